using System;
using System.Web;

namespace PelvoRa
{
	/// <summary>
	/// 현재 사용자의 역할 검사. 역할은 Global이 portalroles 쿠키에서 주체(principal)에 넣는다.
	/// </summary>
	public class PortalSecurity
	{
		/// <summary>
		/// roles는 ';'로 나눈 역할 목록("A;B;"). 하나라도 가지고 있으면 true.
		/// "All Users"는 손님을 포함한 모든 사람이 통과한다.
		/// </summary>
		public static bool IsInRoles(string roles)
		{
			foreach (string role in roles.Split(';'))
			{
				if (role == "")
					continue;
				if (role == "All Users" || IsInRole(role))
					return true;
			}
			return false;
		}

		public static bool IsInRole(string role)
		{
			HttpContext context = HttpContext.Current;
			return context.User != null && context.User.IsInRole(role);
		}
	}
}
