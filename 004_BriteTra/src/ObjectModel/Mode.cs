/*
 * Declares an empty Mode type in the object model namespace.
 */
namespace BriteTra.ObjectModel {
    public class Mode {

    }
}
