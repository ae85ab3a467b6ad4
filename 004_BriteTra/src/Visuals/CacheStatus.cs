/*
 * Lists the three states a cached item can be in.
 */
namespace BriteTra.Visuals {
    public enum CacheStatus {
        Present,
        Loading,
        NotPresent
    }
}
