namespace Chapter08
{
	/// <summary>
	/// Ex99Cookie에서 세션 객체에 저장하는 클래스입니다.
	/// </summary>
	public class TestClass
	{
		public TestClass(string a, string b)
		{
		}
	}
}
