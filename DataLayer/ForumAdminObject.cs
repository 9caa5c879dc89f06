/*
 * Pairs two text identifiers, Command_Id and Post_Id, both null until set.
 */
namespace DataLayer
{
    public class ForumAdminObject
    {
        public string Command_Id { get; set; }

        public string Post_Id { get; set; }

    }
}
