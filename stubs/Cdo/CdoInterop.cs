// Stands in for the CDO for Windows 2000 interop types under the name CdoInterop: ISMTPOnArrival (the interface of an
// SMTP OnArrival event sink), Message (the arriving message it is given: a CDO message read from the service's queue)
// and CdoEventStatus. The SMTP stand-in (stubs/Smtp) calls the registered sinks through them.
namespace CdoInterop
{
	public interface ISMTPOnArrival
	{
		void OnArrival(Message Msg, ref CdoEventStatus EventStatus);
	}

	public interface Message : CDO.IMessage
	{
	}

	public enum CdoEventStatus
	{
		cdoRunNextSink = 0
	}
}
