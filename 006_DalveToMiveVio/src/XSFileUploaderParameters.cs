using System;
using System.Collections;

namespace DalveTo.MiveVio
{
	/// <summary>
	/// What XSFileUploader's save gives back: the document added or replaced (-1 for none), the
	/// documents unzipped, and script for the parent window.
	/// </summary>
	public class XSFileUploaderParameters
	{
		private int _iDocumentId = -1;
		private ArrayList _oDocumentsIds = new ArrayList();
		private string _sJavaScript = "";

		public int DocumentId
		{
			get { return _iDocumentId; }
			set { _iDocumentId = value; }
		}

		public ArrayList DocumentsIds
		{
			get { return _oDocumentsIds; }
		}

		public string JavaScript
		{
			get { return _sJavaScript; }
			set { _sJavaScript = value; }
		}
	}

	/// <summary>
	/// Raised by XSFileUploader when an upload ends (or is cancelled).
	/// </summary>
	public class XSFileUploaderExecutedEventArgs : EventArgs
	{
		private string _sJavaScript = "";
		private bool _bShowDocumentProperties = false;
		private bool _bIsFolderModerated = false;
		private int _iDocumentId = -1;
		private ArrayList _oDocumentIds = null;

		public string JavaScript
		{
			get { return _sJavaScript; }
			set { _sJavaScript = value; }
		}

		public bool ShowDocumentProperties
		{
			get { return _bShowDocumentProperties; }
			set { _bShowDocumentProperties = value; }
		}

		public bool IsFolderModerated
		{
			get { return _bIsFolderModerated; }
			set { _bIsFolderModerated = value; }
		}

		public int DocumentId
		{
			get { return _iDocumentId; }
			set { _iDocumentId = value; }
		}

		public ArrayList DocumentIds
		{
			get { return _oDocumentIds; }
			set { _oDocumentIds = value; }
		}
	}
}
