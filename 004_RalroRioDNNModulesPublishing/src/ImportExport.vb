' Exports lists of module data objects to an XML file and imports them back, using reflection over
' public properties. WriteXMLFile writes one element per list, named after the item type and
' carrying its assembly-qualified name, and inside it one element per item with one child per
' property plus that property's type name. Properties marked NotExportable are skipped.
' ReadXMLFile reloads such a file, forces every PortalID element to the target portal, rebuilds
' each object and passes it to the Import method of the matching Controller type. It maps old IDs
' to new ones, so later records can point at objects created earlier. Both methods lock on the
' interned file path and return a localized HTML summary with per-type counts.
Imports System
Imports System.IO
Imports System.Web.HttpServerUtility
Imports System.Xml
Imports System.Reflection
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Exceptions

''' <summary>
''' Marker attribute: a property carrying it is left out of the export and not set on import, and
''' both sides detect it by type name alone.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class NotExportable
    Inherits Attribute
End Class

Public Class ImportExport
    ''' <summary>
    ''' Each element of oData must be an IList; the runtime type of its first item sets the element
    ''' names and the properties written for every item, and empty lists write nothing.
    ''' </summary>
    Public Shared Function WriteXMLFile(ByVal oData As List(Of Object), ByVal LocalResourceFile As String, ByVal link As String, ByVal filepath As String) As String
        Dim sResponseMessage As String = ""
        Dim totals As New Dictionary(Of String, Integer)
        Dim w As New XmlDocument
        ' Locking on the interned path makes calls for the same file, here and in ReadXMLFile, run
        ' one at a time within this application domain.
        SyncLock String.Intern(filepath)
            ' The writer creates the file or overwrites an existing one at filepath.
            Dim xid As New Xml.XmlTextWriter(filepath, System.Text.Encoding.UTF8)
            Try
                xid.Formatting = Formatting.Indented
                xid.WriteProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
                xid.WriteStartElement("data")

                For Each o As Object In oData
                    Dim list = CType(o, IList)
                    If list.Count > 0 Then

                        Dim infoType = list(0).GetType
                        xid.WriteStartElement(infoType.FullName)
                        xid.WriteAttributeString("assembly", infoType.AssemblyQualifiedName)
                        For Each i In list
                            xid.WriteStartElement(infoType.Name)
                            For Each p As PropertyInfo In infoType.GetProperties
                                Dim export As Boolean = True
                                For Each a As Attribute In p.GetCustomAttributes(False)
                                    ' Matched by name, so any attribute class called NotExportable
                                    ' excludes the property, whatever its namespace.
                                    If CType(a.TypeId, Type).Name = "NotExportable" Then
                                        export = False
                                    End If
                                Next
                                If export Then
                                    xid.WriteStartElement(p.Name)
                                    xid.WriteAttributeString("type", p.PropertyType.Name)
                                    Dim val As Object = p.GetValue(i, Nothing)
                                    ' Nothing gives an empty element, which ReadXMLFile skips
                                    ' because it has no child text node; values are written with
                                    ' ToString under the current culture and parsed back the same
                                    ' way.
                                    If val IsNot Nothing Then
                                        xid.WriteString(p.GetValue(i, Nothing).ToString())
                                    End If
                                    xid.WriteFullEndElement()
                                End If
                            Next
                            xid.WriteFullEndElement()
                            ' Counts per type name with "Info" removed, e.g. ArticleInfo items are
                            ' counted under "Article".
                            If totals.ContainsKey(infoType.Name.Replace("Info", "")) Then
                                totals(infoType.Name.Replace("Info", "")) = totals(infoType.Name.Replace("Info", "")) + 1
                            Else
                                totals.Add(infoType.Name.Replace("Info", ""), 1)
                            End If
                        Next
                        xid.WriteFullEndElement()
                    End If
                Next
                xid.WriteFullEndElement()
            Catch exc As Exception
                ' The writer is closed before the generic error text is returned, and whatever was
                ' written so far stays in the file.
                xid.Close()
                Exceptions.LogException(exc)
                Return Localization.GetString("error_generic", LocalResourceFile)
            End Try
            xid.Close()
            sResponseMessage += Localization.GetString("message_XMLWriteOK", LocalResourceFile)
            For Each kvp In totals
                sResponseMessage += "<br />" & kvp.Key & ": " & kvp.Value
            Next
            sResponseMessage += "<br />" + Localization.GetString("message_XMLWriteFileLocation", LocalResourceFile) + filepath
            sResponseMessage += "<br /><a href=""" + link + """>" + Localization.GetString("message_XMLWriteFileDownload", LocalResourceFile) + "</a>"
        End SyncLock
        Return sResponseMessage
    End Function


    Public Shared Function ReadXMLFile(ByVal filepath As String, ByVal LocalResourceFile As String) As String
        Dim message As String = ""
        ' -1 tells the main overload to use the current portal.
        message = ReadXMLFile(filepath, LocalResourceFile, -1)
        Return message
    End Function

    Public Shared Function ReadXMLFile(ByVal filepath As String, ByVal LocalResourceFile As String, ByVal portalID As Integer) As String
        Dim message As String = ""
        Dim totals As New Dictionary(Of String, Integer)
        Dim documentMap As New Dictionary(Of String, Dictionary(Of String, String))
        Dim doc As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the file are not fetched.
        doc.XmlResolver = Nothing
        SyncLock String.Intern(filepath)
            ' Load sits outside the Try, so a missing or malformed file throws to the caller
            ' instead of producing the generic error message.
            doc.Load(filepath)
            Try
                If portalID = -1 Then portalID = Common.GetCurrentPortalID()
                ' Every PortalID element in the document is overwritten, so imported records land
                ' in the target portal whatever portal they came from.
                Dim GenericNodes = doc.GetElementsByTagName("PortalID")
                For Each xmlTemp As XmlNode In GenericNodes
                    xmlTemp.InnerText = portalID.ToString
                Next
                Dim data = doc.GetElementsByTagName("data")
                For Each group As XmlNode In data
                    Dim types = group.ChildNodes
                    For Each type As XmlNode In types
                        Dim properties = type.ChildNodes
                        ' The assembly attribute written by WriteXMLFile drives type resolution;
                        ' the substring test plus IsModuleType restricts both the info type and
                        ' its controller to the module's namespaces.
                        Dim typeName As String = type.Attributes("assembly").Value
                        If Not typeName.ToLower.Contains("ralrorio") Then
                            Throw New Exception("Non RalroRio class type found in import file.")
                        End If
                        Dim infoType = System.Type.GetType(typeName)
                        ' Every "Info" in the assembly-qualified name becomes "Controller", e.g.
                        ' RalroRio.XInfo resolves RalroRio.XController.
                        Dim controllerType = System.Type.GetType(typeName.Replace("Info", "Controller"))
                        If Not IsModuleType(infoType) OrElse Not IsModuleType(controllerType) Then
                            Throw New Exception("Non RalroRio class type found in import file.")
                        End If
                        Dim controller As Object = Activator.CreateInstance(controllerType)
                        ' Import receives the rebuilt info object; its return value, if any, is
                        ' used as the object's new ID.
                        Dim mi As System.Reflection.MethodInfo = controllerType.GetMethod("Import")
                        ' ID-map key for this type, e.g. ArticleInfo gives "ArticleID"; property
                        ' elements with that name are translated through it.
                        Dim oldID As String = infoType.Name.Replace("Info", "") + "ID"
                        If Not documentMap.ContainsKey(oldID) Then
                            documentMap.Add(oldID, New Dictionary(Of String, String))
                        End If
                        For Each obj As XmlNode In properties
                            Dim info As Object = Activator.CreateInstance(infoType)
                            Dim propertiesNode = obj.ChildNodes
                            Dim targetID As String = ""
                            For Each [property] As XmlNode In propertiesNode
                                If [property].FirstChild IsNot Nothing Then
                                    Dim value As String = [property].FirstChild.Value
                                    ' If the element name is an ID-map key and its old value was
                                    ' already mapped, the new ID is used. Otherwise the raw value
                                    ' is kept as targetID, to be mapped once this object is
                                    ' imported. E.g. Article 5 imported as 12 records "5"→"12",
                                    ' and a later item with ArticleID 5 receives 12.
                                    If documentMap.ContainsKey([property].Name) Then
                                        If documentMap([property].Name).ContainsKey([property].FirstChild.Value) Then
                                            value = documentMap([property].Name)([property].FirstChild.Value)
                                        Else
                                            targetID = [property].FirstChild.Value
                                        End If
                                    End If
                                    ' The type attribute chooses how the text is converted,
                                    ' through getPropertyObject.
                                    Dim pinfo As Object = getPropertyObject([property].Attributes("type").Value, value)
                                    Dim export As Boolean = True
                                    ' GetProperty returns Nothing for an element with no matching
                                    ' property; that throws here and stops the rest of the import,
                                    ' though objects already imported remain.
                                    For Each a As Attribute In infoType.GetProperty([property].Name).GetCustomAttributes(False)
                                        If CType(a.TypeId, System.Type).Name = "NotExportable" Then
                                            export = False
                                        End If
                                    Next
                                    If export Then
                                        infoType.GetProperty([property].Name).SetValue(info, pinfo, Nothing)
                                    End If
                                End If
                            Next
                            Dim toID = mi.Invoke(controller, New Object() {info})
                            If targetID <> "" Then
                                ' Only the first import of a given old ID is mapped, and a Nothing
                                ' or empty return leaves it unmapped.
                                If Not documentMap(oldID).ContainsKey(targetID) Then
                                    If toID IsNot Nothing Then
                                        If toID.ToString.Length > 0 Then
                                            documentMap(oldID).Add(targetID, toID.ToString)
                                        End If
                                    End If
                                End If
                            End If
                            If totals.ContainsKey(infoType.Name.Replace("Info", "")) Then
                                totals(infoType.Name.Replace("Info", "")) = totals(infoType.Name.Replace("Info", "")) + 1
                            Else
                                totals.Add(infoType.Name.Replace("Info", ""), 1)
                            End If
                        Next
                    Next
                Next


                message += Localization.GetString("message_XMLReadOK", LocalResourceFile)
                For Each kvp In totals
                    message += "<br />" & kvp.Key & ": " & kvp.Value
                Next
            Catch exc As Exception
                message = Localization.GetString("error_generic", LocalResourceFile)
                Exceptions.LogException(exc)
            End Try
        End SyncLock
        ' Changes every "Images" in the message, localized text included, so the image count reads
        ' as references.
        message = message.Replace("Images", "Images Referenced")
        Return message
    End Function

    Private Shared Function IsModuleType(ByVal t As System.Type) As Boolean
        ' Nothing, generic types and types without a namespace are rejected outright.
        If t Is Nothing OrElse t.IsGenericType OrElse t.Namespace Is Nothing Then Return False
        ' The namespace must be exactly "RalroRio" or begin with "RalroRio.", ignoring case. So
        ' "RalroRioX" is rejected.
        Return t.Namespace.Equals("RalroRio", StringComparison.OrdinalIgnoreCase) OrElse t.Namespace.StartsWith("RalroRio.", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Converts exported text by the recorded type name, parsing with the current culture; only
    ''' Int32, DateTime, String, Boolean, Decimal and DBNull are handled, and any other name yields
    ''' a plain Object, which SetValue rejects unless the property is typed Object.
    ''' </summary>
    Public Shared Function getPropertyObject(ByVal type As String, ByVal value As String) As Object
        ' handle simple types
        If type = GetType(Int32).Name Then
            Return Integer.Parse(value)
        ElseIf type = GetType(DateTime).Name Then
            Return DateTime.Parse(value)
        ElseIf type = GetType(String).Name Then
            Return value
        ElseIf type = GetType(Boolean).Name Then
            Return Boolean.Parse(value)
        ElseIf type = GetType(Decimal).Name Then
            Return Decimal.Parse(value)
        ElseIf type = GetType(DBNull).Name Then
            ' A DBNull-typed value is passed back as its raw string.
            Return value
        End If
        Return New Object
    End Function

End Class
