Namespace iGrid
    ' The start of the add-in server and its handlers for Inventor's application and selection events.
    Partial Public Class StandardAddInServer

        ''' <summary>
        ''' Called by Inventor when the add-in loads: keeps the application, reads the settings, joins
        ''' the events, defines the button and puts it on the ribbons. A grid that was open when
        ''' Inventor closed starts again the way the button starts it.
        ''' </summary>
        Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate
            Try
                General.oApp = addInSiteObject.Application
                m_ClientID = AddInGuid(GetType(StandardAddInServer))
                General.MySetting = New XMLSettings.XMLSettings("C:\ProgramData\NORVIBEX\iGrid2016\Config.xml")
                General.TDes = New XMLSettings.TripleDES
                FavArray = Split(General.MySetting.GetValue("FAVORITEN", "Favoriten"), ",")
                ExpArray = Split(General.MySetting.GetValue("OPTIONS", "Expand"), ",")

                UIManager = General.oApp.UserInterfaceManager
                oUInterEvents = UIManager.UserInterfaceEvents
                oAppEvents = General.oApp.ApplicationEvents
                UinputEvents = General.oApp.CommandManager.UserInputEvents
                General.dockablewindowevents = UIManager.DockableWindows.Events

                m_buttonDef = General.oApp.CommandManager.ControlDefinitions.AddButtonDefinition("iProperty Grid", "id_iPropertyGrid", Inventor.CommandTypesEnum.kQueryOnlyCmdType, m_ClientID, "iProperties im Grid anzeigen und bearbeiten", "iProperty Grid", , , Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)
                CreateOrUpdateRibbonUserInterface()

                If General.MySetting.GetValue("OPTIONS", "Visible") = "True" Then m_buttonDef_OnExecute(Nothing)
            Catch ex As Exception
                XMLSettings.Helper.ErrLog(ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' The activated document becomes SelDoc, also before the grid was started, so that the
        ''' window shows it when it first opens.
        ''' </summary>
        Private Sub oAppEvents_OnActivateDocument(ByVal DocumentObject As Inventor.Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles oAppEvents.OnActivateDocument
            Try
                If BeforeOrAfter <> Inventor.EventTimingEnum.kAfter Then Exit Sub
                General.SelDoc = DocumentObject
                ShowInGrid(DocumentObject)
            Catch ex As Exception
                XMLSettings.Helper.ErrLog(ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' In an assembly, one selected occurrence shows its document; several are merged by the
        ''' grid (the first one is read, aktualisieren merges the others).
        ''' </summary>
        Private Sub UinputEvents_OnSelect(ByVal JustSelectedEntities As Inventor.ObjectsEnumerator, ByRef MoreSelectedEntities As Inventor.ObjectCollection, ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles UinputEvents.OnSelect
            Try
                Dim oDoc As Inventor.Document = General.oApp.ActiveDocument
                If oDoc.DocumentType <> Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then Exit Sub
                Dim occurrences As New List(Of Inventor.ComponentOccurrence)
                For Each selected As Object In oDoc.SelectSet
                    If TypeOf selected Is Inventor.ComponentOccurrence Then occurrences.Add(selected)
                Next
                If occurrences.Count = 0 Then Exit Sub
                If occurrences.Count = 1 Then
                    General.SelDoc = occurrences(0).Definition.Document
                Else
                    General.MultiSelDocs = occurrences.ToArray
                End If
                ShowInGrid(occurrences(0).Definition.Document)
            Catch ex As Exception
                XMLSettings.Helper.ErrLog(ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' With nothing selected any more, the grid goes back to the active document.
        ''' </summary>
        Private Sub UinputEvents_OnUnSelect(ByVal UnSelectedEntities As Inventor.ObjectsEnumerator, ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles UinputEvents.OnUnSelect
            Try
                If General.oApp.ActiveDocument.SelectSet.Count > 0 Then Exit Sub
                General.SelDoc = General.oApp.ActiveDocument
                ShowInGrid(General.SelDoc)
            Catch ex As Exception
                XMLSettings.Helper.ErrLog(ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Once the grid was started, it reads the document again and reapplies its view.
        ''' </summary>
        Private Sub ShowInGrid(ByVal oDoc As Inventor.Document)
            If Not General.IsStarted Then Exit Sub
            General.CreateWindow(True)
            General.Gwin.ReadProps(General.Gwin.GetPropSet(oDoc))
            General.Gwin.aktualisieren()
        End Sub
    End Class
End Namespace
