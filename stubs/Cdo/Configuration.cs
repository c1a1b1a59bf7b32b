// Stands in for the CDO for Windows 2000 Configuration object (interop namespace CDO): its Fields, read by
// MessageClass.Send (sendusing), and CdoSendUsing.
namespace CDO
{
	public enum CdoSendUsing
	{
		cdoSendUsingPickup = 1
	}

	public interface IConfiguration
	{
		ADODB.Fields Fields { get; }
	}

	public interface Configuration : IConfiguration
	{
	}

	public class ConfigurationClass : IConfiguration, Configuration
	{
		ADODB.FieldsClass fields = new ADODB.FieldsClass();

		public ADODB.Fields Fields
		{
			get { return fields; }
		}

		// The value of a field after Fields.Update (names as CDO spells them, case-sensitive).
		internal object this[string name]
		{
			get { return fields.Saved("http://schemas.microsoft.com/cdo/configuration/" + name); }
		}
	}
}
