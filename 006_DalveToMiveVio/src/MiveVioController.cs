/*
 * Feeds the portal's search indexer one search item per document when a module's settings turn
 * search on, and clears the module's stored search items when they do not. The code reads the flag
 * from the module settings and then checks the module definition's friendly name. It then walks
 * every folder of the portal and turns each folder's documents into search items, using the
 * controller's own folder and document reads. Null is returned whenever no collection is built.
 */
using System;
using System.Web;
using System.Collections;

using DotNetNuke;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Definitions;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Services.Search;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Entities.Users;

using XSSecurity = DalveTo.MiveVio.Security;
namespace DalveTo.MiveVio
{
    public partial class MiveVioController : ISearchable
    {
        #region IModuleSearchable Members
        public SearchItemInfoCollection GetSearchItems(ModuleInfo oModuleInfo)
        {
			// Starts as false, so a missing, empty or unparsable setting leaves search off and
			// leads to the delete branch below.
			bool bEnableDNNSearch = false;
			ModuleController oModuleController = new ModuleController();
			Hashtable oModuleSettings = oModuleController.GetModuleSettings(oModuleInfo.ModuleID);
			if (oModuleSettings["xsdl_DNNSearchEnabled"] != null)
			{
				try
				{
					// Boolean.Parse accepts only "true" or "false" in any letter case. A value
					// such as "yes" throws FormatException, which the catch logs before forcing
					// the flag back to false. An empty string skips the parse and keeps false.
					if ((string)oModuleSettings["xsdl_DNNSearchEnabled"] != string.Empty)
						bEnableDNNSearch = Boolean.Parse((string)oModuleSettings["xsdl_DNNSearchEnabled"]);
				}
				catch (Exception exc)
				{
					Exceptions.LogException(exc);
					bEnableDNNSearch = false;
				}
			}

            if (bEnableDNNSearch)
            {
                ModuleDefinitionController oModuleDefinitionController = new ModuleDefinitionController();
                ModuleDefinitionInfo oModuleDefinitionInfo = oModuleDefinitionController.GetModuleDefinition(oModuleInfo.ModuleDefID);

                if (oModuleDefinitionInfo != null)
                {
					const string sXSDLFriendlyName = "Open-DocumentLibrary";

                    // Only modules whose definition has this friendly name are indexed. Any other
                    // definition returns null here, and a null definition falls through to the
                    // final return null.
                    if (oModuleDefinitionInfo.FriendlyName == sXSDLFriendlyName)
                    {

						MiveVioController oMiveVioController = new MiveVioController();
						ArrayList colFolders = null;
						colFolders = oMiveVioController.SelectFolderAll(false, oModuleInfo.PortalID);
						SearchItemInfoCollection oSearchItemInfoCollection = new SearchItemInfoCollection();

						foreach (object oXSFolderObject in colFolders)
						{
							MiveVioInfoFolder oXSFolder = (MiveVioInfoFolder)oXSFolderObject;

							ArrayList colDocuments = oMiveVioController.SelectDocumentByFolderId(oXSFolder.FolderId);
							if (colDocuments != null)
							{
								foreach (object oXSDocumentObject in colDocuments)
								{
									MiveVioInfoDocument oXSDocument = (MiveVioInfoDocument)oXSDocumentObject;
									// The title is the module title plus the document name, e.g.
									// "Library - Report.pdf". The description has its HTML
									// stripped and is cut to 100 characters ending in "...". The
									// date is the modified date unless that is DateTime.MinValue,
									// in which case the upload date is used. The document id is
									// the search key, and "xsfid=" plus the folder id, e.g.
									// "xsfid=12", is the query string.
									SearchItemInfo oSearchItemInfo = new SearchItemInfo(oModuleInfo.ModuleTitle + " - " + oXSDocument.DocumentName
									, DotNetNuke.Common.Utilities.HtmlUtils.Shorten(DotNetNuke.Common.Utilities.HtmlUtils.Clean(oXSDocument.DocumentDescription, false), 100, "...")
									, oXSDocument.DNNUserId_Uploaded
										, oXSDocument.DocumentDate_Modified != DateTime.MinValue ? oXSDocument.DocumentDate_Modified : oXSDocument.DocumentDate_Uploaded
									, oModuleInfo.ModuleID 
									, oXSDocument.DocumentId.ToString()
									, oXSDocument.DocumentName + " " + oXSDocument.DocumentDescription
									, "xsfid=" + oXSDocument.FolderId.ToString()
									, DotNetNuke.Common.Utilities.Null.NullInteger 
									);

									oSearchItemInfoCollection.Add(oSearchItemInfo);
								}
							}
						}

                        return oSearchItemInfoCollection;
                    }
                    else
                    {
                        return null;
                    }

                }
            }
            else
            {
                try
                {
                    // With search off, the module's stored search items are deleted. A failure
                    // here is only logged, so the indexer still gets null instead of an exception.
                    DotNetNuke.Data.DataProvider.Instance().DeleteSearchItems(oModuleInfo.ModuleID);
                }
                catch (Exception exc)
                {
                    Exceptions.LogException(exc);
                }
            }

            return null;
        }
        #endregion IModuleSearchable Members


    }
}
