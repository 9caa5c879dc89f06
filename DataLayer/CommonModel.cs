/*
 * Holds a single settable long, RolePriority, which is zero until assigned.
 */
namespace DataLayer
{
    public class CommonModel
    {
        public long RolePriority { get; set; }


    }
}
