/*
 * Access tiers ordered from most to least privileged and numbered 0, 1 and 2; the seeded Admin,
 * Manager and Operator accounts get one each.
 */
namespace ZalriVo.User
{
    public enum UserAuthorityLevel
    {
        UserAuthoritySuperAdministrator, //super administrator, can to everthing on this product
        UserAuthorityNormalAdministrator,//normal administrator, can to most of for maintaining the machines
        UserAuthorityStaff,//normal staff, can to view, query the info of the machines
    }
}
