/*
 * Records one audited action with the user, display name, comment, local time, time-zone name and
 * the running assembly's major.minor file version, laid out for XML serialization. The raw
 * DateTime is kept out of the XML. The string Date property writes and reads it instead.
 * ActionString turns the action kind into a display label.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Reflection;
using System.Globalization;

namespace CfrPart11
{
	/// <summary>
	/// Stores a temporal singular action on the data.
	/// </summary>
	[Serializable]
	public class AuditAction
	{
		[XmlElement("actiontype")]
		public ActionType action;
		[XmlIgnore]
		public DateTime date;
		[XmlElement("user")]
		public string user;
		[XmlElement("displayName")]
		public string displayName;
		[XmlElement("comment")]
		public string comment;
		[XmlElement("timezone")]
		public string zoneName;
		[XmlElement("version")]
		public string version;

		[XmlElement("date")]
		public string Date {
			// The "s" pattern (yyyy-MM-ddTHH:mm:ss) has no fractional seconds or offset, so
			// sub-second precision is lost on a round trip.
			get{ return date.ToString("s",System.Globalization.CultureInfo.InvariantCulture);}
			set
			{
				// Text from the first '+' onward is cut, so "2000-01-01T10:00:00+02:00" parses as
				// 10:00 with the offset dropped.
				int i = value.IndexOf('+');
				string de = value;
				if(i>0)
					de = value.Remove(i);
				date=DateTime.Parse(de,System.Globalization.CultureInfo.InvariantCulture);
			}
		}

		internal AuditAction()
		{
		}

		internal AuditAction(ActionType action, string user, string displayName, string comment)
		{
			this.action=action;
			this.user = user;
			this.displayName = displayName;
			this.comment = comment;
			date = DateTime.Now;
			// Uses the daylight name when the captured time falls in daylight saving, otherwise
			// the standard name.
			zoneName = System.TimeZone.CurrentTimeZone.StandardName;
			if(System.TimeZone.CurrentTimeZone.IsDaylightSavingTime(date))
				zoneName = System.TimeZone.CurrentTimeZone.DaylightName;

			Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
			// When no location is available, version stays null.
			if(assembly == null || assembly.Location == null)
				return;
			System.Diagnostics.FileVersionInfo versionInfo =
				System.Diagnostics.FileVersionInfo.GetVersionInfo(assembly.Location);
			
			version = versionInfo.FileMajorPart.ToString(System.Globalization.CultureInfo.InvariantCulture)
				+ "." + versionInfo.FileMinorPart.ToString(System.Globalization.CultureInfo.InvariantCulture);
		}

		internal string ActionString
		{
			get
			{
				string str = string.Empty;
				
				switch (action)
				{
					case ActionType.AddImage:
						str = "Add Image file";
						break;
					case ActionType.CheckIn:
						str = "Store Analysed Data";
						break;
					case ActionType.Checkout:
						str = "Start Analysing Data";
						break;
					case ActionType.UndoCheckout:
						str = "Undo Current Edits";
						break;
					case ActionType.Approve:
						str = "Approve Data";
						break;
					case ActionType.UndoApprove:
						str = "Undo Data Approval";
						break;
					// Any action without a case gets an empty label.
					default:
						break;
				}

				return str;
			}
		}
	}
}
