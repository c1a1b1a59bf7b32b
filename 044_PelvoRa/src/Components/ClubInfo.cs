/*
 * Plain data holder for one club: public fields only, with no methods or checks, so the code that
 * creates it must set each field it needs.
 */
using System;

namespace PelvoRa.Components
{
	public class ClubInfo
	{
		// public members
        public string subject;
        public string sysopId;
        public string viceSysopId;
        public string sysopName;
        public string sysopEmail;

        public int memberCount;
        /// <summary>
        /// Left unset, this stays DateTime.MinValue, the strings stay null and the numbers zero.
        /// </summary>
        public DateTime CreatedDate;
        public string frontTableName;
        public string introHtml;
        public string mainHtml;
        public byte skinType;

        public int classId;

		public byte publicType;

        public string className;
        public string classImagePath;
	}
}
