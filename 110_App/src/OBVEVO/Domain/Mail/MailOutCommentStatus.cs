/*
 * Two comment modes, with Rewrite at zero and Append at one, by declaration order.
 */
namespace OBVEVO.Domain.Mail
{
	public enum MailOutCommentStatus
	{
		Rewrite,
		Append
	}
}
