/*
 * Declares a byte-backed image size enumeration and a plain two-string value struct.
 */
namespace MyWebLibs.Daltavan
{
	public enum ImageSize : byte
	{
		All,
		Large,
		Middle,
		Small
	}

	public struct Kind
	{
		public string Nmae;
		public string Simpler;
	}
}
