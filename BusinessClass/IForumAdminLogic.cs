/*
 * Declares forum admin calls: list topics and reply details, and delete topics or replies.
 */
using DataLayer;
using System.Data;

namespace BusinessLayer
{
    public interface IForumAdminLogic
    {
        DataTable Forum_TopicList();
        void Forum_TopicDelete(ForumAdminObject obj);

        DataTable Forum_TopicRepliesDetails(ForumAdminObject obj);
        void Forum_RepliesDelete(ForumAdminObject obj);
    }
}
