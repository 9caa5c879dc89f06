/*
 * Collects login, name, password-change and role fields as unchecked settable properties; RoleId
 * and Priority are text here, and Admin_ID starts at zero.
 */
namespace DataLayer
{
    public class LoginObject
    {
        public string UserName { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string Password { get; set; }
        public string UserType { get; set; }
        public string NewPassword { get; set; }
        public int Admin_ID { get; set; }
        public string RoleId { get; set; }
        public string Priority { get; set; }
    }
}
