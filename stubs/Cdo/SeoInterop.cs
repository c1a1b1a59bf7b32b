// Stands in for the interop type IEventIsCacheable of the Server Extension Objects (SEO), which the SMTP service asks
// whether it may keep one sink object for every event (the SMTP stand-in, stubs/Smtp, does so).
namespace SeoInterop
{
	public interface IEventIsCacheable
	{
		void IsCacheable();
	}
}
