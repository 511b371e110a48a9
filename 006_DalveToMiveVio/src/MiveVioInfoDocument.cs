/*
 * Holds the stored details of one document. These are identifiers for the document, its version
 * and its moderation record, its folder, its names, description, size and path, who uploaded and
 * last modified it and when, plus two flags and a moderation status. Every stored value is a plain
 * field behind a get/set property with no checks, so any field left unset keeps its default (0,
 * null, false or DateTime.MinValue). The read-only properties DocumentSizeKb,
 * DocumentDate_UploadedFormatted and DocumentDate_ModifiedFormatted build display text from those
 * fields on each read; the two date properties go through GetDateTime.
 */
using System;
using System.Globalization;
using System.Threading;
using DotNetNuke;

namespace DalveTo.MiveVio
{
	public class MiveVioInfoDocument
	{
		/// <summary>
		/// Identifiers of the document, its version and its moderation record; each is 0 until it
		/// is assigned.
		/// </summary>
		private int _DocumentId;
		private int _DocumentVersionId;
		private int _DocumentModerateId;

		private int _FolderId;
		private string _DocumentName;
		private string _DocumentNameInternal;
		private string _DocumentDescription;
		private long _DocumentSize;
		private string _DocumentPath;
		private DateTime _DocumentDate_Uploaded;
		private int _DNNUserId_Uploaded;
		private string _DNNUserName_Uploaded;
		private string _DNNUserFullName_Uploaded;
		private DateTime _DocumentDate_Modified;
		private int _DNNUserId_Modified;
		private string _DNNUserName_Modified;
		private string _DNNUserFullName_Modified;

		private bool _DocumentVersionsExist;
		private bool _DocumentTrackOn;
		private DalveTo.XSSecurity.DocumentModerateStatus _DocumentModerateStatus;

		public MiveVioInfoDocument()
		{
		}

		public int DocumentVersionId
		{
			get
			{
				return _DocumentVersionId;
			}
			set
			{
				_DocumentVersionId = value;
			}
		}
		public int DocumentModerateId
		{
			get
			{
				return _DocumentModerateId;
			}
			set
			{
				_DocumentModerateId = value;
			}
		}
		public int DocumentId
		{
			get
			{
				return _DocumentId;
			}
			set
			{
				_DocumentId = value;
			}
		}
		public int FolderId
		{
			get
			{
				return _FolderId;
			}
			set
			{
				_FolderId = value;
			}
		}
		public string DocumentName
		{
			get
			{
				return _DocumentName;
			}
			set
			{
				_DocumentName = value;
			}
		}
		public string DocumentNameInternal
		{
			get
			{
				return _DocumentNameInternal;
			}
			set
			{
				_DocumentNameInternal = value;
			}
		}
		public string DocumentDescription
		{
			get
			{
				return _DocumentDescription;
			}
			set
			{
				_DocumentDescription = value;
			}
		}
		public long DocumentSize
		{
			get
			{
				try
				{
					return _DocumentSize;
				}
				catch
				{
					return 0;
				}
			}
			set
			{
				_DocumentSize = value;
			}
		}
		/// <summary>
		/// Picks the unit by dividing by 1024 until the value is under 1024, stopping at GB. For
		/// example, 5,242,880 bytes gives 5120 KB, which is not under 1024, so it becomes 5.00 MB.
		/// A size of 1024 GB or more stays in GB, and a negative size stays in the KB branch. The
		/// number is formatted under the current thread culture, so the decimal separator follows
		/// that culture.
		/// </summary>
		public string DocumentSizeKb
		{
			get
			{
				try
				{
					string sKb = "";
					// The size is divided as a decimal, so 1536 bytes shows "1.50 KB".
					decimal nKb = ((decimal)DocumentSize / 1024);
					if (nKb < (new decimal(1024)))
					{
						sKb = nKb.ToString("0.00") + " KB";
					}
					else
					{
						nKb = (nKb / (new decimal(1024)));
						if (nKb < (new decimal(1024)))
						{
							sKb = nKb.ToString("0.00") + " MB";
						}
						else
						{
							nKb = (nKb / (new decimal(1024)));
							sKb = nKb.ToString("0.00") + " GB";
						}
					}
					return sKb;
				}
				catch
				{
					return "";
				}
			}
		}
		public string DocumentPath
		{
			get
			{
				return _DocumentPath;
			}
			set
			{
				_DocumentPath = value;
			}
		}
		public DateTime DocumentDate_Uploaded
		{
			get
			{
				return _DocumentDate_Uploaded;
			}
			set
			{
				_DocumentDate_Uploaded = value;
			}
		}
		public string DocumentDate_UploadedFormatted
		{
			get
			{
				return GetDateTime(DocumentDate_Uploaded);
			}
		}
		public int DNNUserId_Uploaded
		{
			get
			{
				return _DNNUserId_Uploaded;
			}
			set
			{
				_DNNUserId_Uploaded = value;
			}
		}
		public string DNNUserName_Uploaded
		{
			get
			{
				return _DNNUserName_Uploaded;
			}
			set
			{
				_DNNUserName_Uploaded = value;
			}
		}
		public string DNNUserFullName_Uploaded
		{
			get
			{
				return _DNNUserFullName_Uploaded;
			}
			set
			{
				_DNNUserFullName_Uploaded = value;
			}
		}
		public DateTime DocumentDate_Modified
		{
			get
			{
				return _DocumentDate_Modified;
			}
			set
			{
				_DocumentDate_Modified = value;
			}
		}
		public string DocumentDate_ModifiedFormatted
		{
			get
			{
				return GetDateTime(DocumentDate_Modified);
			}
		}
		public int DNNUserId_Modified
		{
			get
			{
				return _DNNUserId_Modified;
			}
			set
			{
				_DNNUserId_Modified = value;
			}
		}
		public string DNNUserName_Modified
		{
			get
			{
				return _DNNUserName_Modified;
			}
			set
			{
				_DNNUserName_Modified = value;
			}
		}
		public string DNNUserFullName_Modified
		{
			get
			{
				return _DNNUserFullName_Modified;
			}
			set
			{
				_DNNUserFullName_Modified = value;
			}
		}
		/// <summary>
		/// Returns an empty string when the date part equals DateTime.MinValue, which is also the
		/// value of any DateTime field that was never assigned. Otherwise it builds a CultureInfo
		/// from the name of the current thread culture, with user overrides allowed. ToString with
		/// no format string then gives that culture's general date and time pattern, so the output
		/// changes with whatever culture the request thread is running under.
		/// </summary>
		public string GetDateTime(DateTime dDateTime)
		{
			if (dDateTime.Date != System.DateTime.MinValue && dDateTime.Date != System.DateTime.MaxValue)
			{
				System.IFormatProvider provider = new System.Globalization.CultureInfo(Thread.CurrentThread.CurrentCulture.ToString(),true);
				return dDateTime.ToString(provider);
			}
			return string.Empty;
		}
		public bool DocumentVersionsExist
		{
			get
			{
				return _DocumentVersionsExist;
			}
			set
			{
				_DocumentVersionsExist = value;
			}
		}
		public bool DocumentTrackOn
		{
			get
			{
				return _DocumentTrackOn;
			}
			set
			{
				_DocumentTrackOn = value;
			}
		}
		public XSSecurity.DocumentModerateStatus DocumentModerateStatus
		{
			get
			{
				return _DocumentModerateStatus;
			}
			set
			{
				_DocumentModerateStatus = value;
			}
		}
	}
}
