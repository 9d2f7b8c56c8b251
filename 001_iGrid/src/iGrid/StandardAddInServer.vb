' Adds one "iProperty Grid" button to the Assembly, Part and Drawing ribbons of Inventor and opens
' the grid window when that button is clicked. CreateOrUpdateRibbonUserInterface finds or creates
' a tab in each ribbon, adds a panel to it and places the shared button definition on that panel.
' It runs again whenever Inventor resets its ribbon. It reads UIManager, m_buttonDef and
' m_ClientID, so these must be set before the ribbon is built. Deactivate releases the shared
' application object held in General.
Imports System.Runtime.InteropServices
Namespace iGrid
    <Guid("6DE86C47-6D62-4B36-BD73-9AA7E0025BE7"), _
    ProgId("iGrid2016.AddInServer")> _
    Partial Public Class StandardAddInServer
        Implements Inventor.ApplicationAddInServer
        ''' <summary>
        ''' Client id passed as the owner of every tab and panel created below.
        ''' </summary>
        Private m_ClientID As String
        Private largeIconSize As Integer

        ''' <summary>
        ''' The single button definition placed on all three panels; its clicks arrive in
        ''' m_buttonDef_OnExecute.
        ''' </summary>
        Private WithEvents m_buttonDef As Inventor.ButtonDefinition
        Private WithEvents oUInterEvents As Inventor.UserInterfaceEvents
        Private WithEvents oAppEvents As Inventor.ApplicationEvents
        Private WithEvents UIManager As Inventor.UserInterfaceManager
        Private WithEvents UinputEvents As Inventor.UserInputEvents

        Private WithEvents mEventsObj As Inventor.BrowserPanesEvents
        Private WithEvents bp As Inventor.BrowserPane

        ''' <summary>
        ''' Releases the COM reference in General.oApp and clears the shared settings object; any
        ''' error is logged with its stack trace and not rethrown.
        ''' </summary>
        Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(General.oApp)
                General.oApp = Nothing
                General.MySetting = Nothing
            Catch ex As Exception
                XMLSettings.Helper.ErrLog(ex.StackTrace)
            End Try
        End Sub

        Public Sub ExecuteCommand(ByVal CommandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand

        End Sub

        ''' <summary>
        ''' Returning Nothing exposes no automation object to other clients.
        ''' </summary>
        Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Builds the UI for each ribbon in three steps: pick the tab id, find or create that tab,
        ''' then add a panel holding the button and a separator. For example, if the Assembly ribbon
        ''' has a tab whose display name is "Norvibex" and whose internal name is "T1", assyTab
        ''' becomes "T1" and that tab is reused. With no such tab, "id_assTabGrid" is looked up and
        ''' created if it is absent.
        ''' </summary>
        Public Sub CreateOrUpdateRibbonUserInterface()
            Try
                Dim assyRibbon As Inventor.Ribbon = UIManager.Ribbons.Item("Assembly")
                Dim partRibbon As Inventor.Ribbon = UIManager.Ribbons.Item("Part")
                Dim drawRibbon As Inventor.Ribbon = UIManager.Ribbons.Item("Drawing")

                Dim assyTab As String = "id_assTabGrid"
                Dim partTab As String = "id_prtTabGrid"
                Dim drawTab As String = "id_drwTabGrid"

                Dim assyRibbonTab As Inventor.RibbonTab = Nothing
                Dim partRibbonTab As Inventor.RibbonTab = Nothing
                Dim drawRibbonTab As Inventor.RibbonTab = Nothing

                ' Reuse any existing tab whose display name matches "norvibex" in any letter case,
                ' so this panel joins that tab instead of adding a second one; otherwise the
                ' default id above is kept.
                For Each assyTb As Inventor.RibbonTab In assyRibbon.RibbonTabs
                    If assyTb.DisplayName.ToLower = "norvibex" Then
                        assyTab = assyTb.InternalName
                    End If
                Next
                For Each prtTb As Inventor.RibbonTab In partRibbon.RibbonTabs
                    If prtTb.DisplayName.ToLower = "norvibex" Then
                        partTab = prtTb.InternalName
                    End If
                Next
                For Each drwTb As Inventor.RibbonTab In drawRibbon.RibbonTabs
                    If drwTb.DisplayName.ToLower = "norvibex" Then
                        drawTab = drwTb.InternalName
                    End If
                Next

                ' Item throws when no tab has the id, so each Catch is the path that creates the
                ' tab.
                Try
                    assyRibbonTab = assyRibbon.RibbonTabs.Item(assyTab)
                Catch
                    assyRibbonTab = assyRibbon.RibbonTabs.Add("NORVIBEX", assyTab, m_ClientID, "", False, False)
                End Try
                Try
                    partRibbonTab = partRibbon.RibbonTabs.Item(partTab)
                Catch
                    partRibbonTab = partRibbon.RibbonTabs.Add("NORVIBEX", partTab, m_ClientID, "", False, False)
                End Try
                Try
                    drawRibbonTab = drawRibbon.RibbonTabs.Item(drawTab)
                Catch
                    drawRibbonTab = drawRibbon.RibbonTabs.Add("NORVIBEX", drawTab, m_ClientID, "", False, False)
                End Try

                Dim assyDefaultPanel As Inventor.RibbonPanel
                Dim partDefaultPanel As Inventor.RibbonPanel
                Dim drawDefaultPanel As Inventor.RibbonPanel

                assyDefaultPanel = Nothing
                ' Panels are added without checking for an existing one. If any Add throws, the
                ' outer Catch logs it, and the later panels and all buttons are skipped.
                assyDefaultPanel = assyRibbonTab.RibbonPanels.Add("iProperty Grid", "id_assPanelGrid", m_ClientID, "", False)

                partDefaultPanel = partRibbonTab.RibbonPanels.Add("iProperty Grid", "id_prtPanelGrid", m_ClientID, "", False)
                drawDefaultPanel = drawRibbonTab.RibbonPanels.Add("iProperty Grid", "id_drwPanelGrid", m_ClientID, "", False)

                ' A failure on one panel stops the buttons for the panels after it; only the
                ' message is logged.
                Try
                    assyDefaultPanel.CommandControls.AddButton(m_buttonDef, True, True, "", False)
                    assyDefaultPanel.CommandControls.AddSeparator("", False)

                    partDefaultPanel.CommandControls.AddButton(m_buttonDef, True, True, "", False)
                    partDefaultPanel.CommandControls.AddSeparator("", False)

                    drawDefaultPanel.CommandControls.AddButton(m_buttonDef, True, True, "", False)
                    drawDefaultPanel.CommandControls.AddSeparator("", False)
                Catch ex As Exception
                    XMLSettings.Helper.ErrLog(ex.Message)
                End Try


            Catch ex As Exception
                XMLSettings.Helper.ErrLog(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Does nothing and leaves HandlingCode as Inventor passed it.
        ''' </summary>
        Public Sub BrowserPanesEvents_OnBrowserNodeActivate_Handler(ByVal BrowserNodeDefinition As Object, _
                                                ByVal Context As Inventor.NameValueMap, _
                                                ByRef HandlingCode As Inventor.HandlingCodeEnum) _
                                                Handles mEventsObj.OnBrowserNodeActivate
        End Sub

        ''' <summary>
        ''' A ribbon reset removes the custom tabs and panels, so they are rebuilt here.
        ''' </summary>
        Private Sub oUInterEvents_OnResetRibbonInterface(ByVal Context As Inventor.NameValueMap) Handles oUInterEvents.OnResetRibbonInterface
            CreateOrUpdateRibbonUserInterface()
        End Sub


        ''' <summary>
        ''' Acts only when CheckLizenz("2016", 10) returns True. It then persists Visible=True and
        ''' sets IsStarted. With zero open documents both still change, but no window is created.
        ''' </summary>
        Private Sub m_buttonDef_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_buttonDef.OnExecute
            Try
                If General.CheckLizenz("2016", 10) Then
                    General.MySetting.SetValue("OPTIONS", "Visible", "True")
                    General.IsStarted = True
                    If (General.oApp.Documents.Count > 0) Then
                        General.CreateWindow(True)
                    End If
                End If

            Catch ex As Exception
                XMLSettings.Helper.ErrLog(ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the type's first GuidAttribute in braces; for this class that is
        ''' "{6DE86C47-6D62-4B36-BD73-9AA7E0025BE7}". If the type has no such attribute, indexing
        ''' element 0 throws. The Finally then sets an empty result, but the exception still reaches
        ''' the caller.
        ''' </summary>
        Public Shared ReadOnly Property AddInGuid(ByVal t As Type) As String
            Get
                Dim guidText As String = ""
                Try
                    Dim customAttributes() As Object = t.GetCustomAttributes(GetType(GuidAttribute), False)
                    Dim guidAttribute As GuidAttribute = CType(customAttributes(0), GuidAttribute)
                    guidText = "{" & guidAttribute.Value.ToString() & "}"
                Finally
                    AddInGuid = guidText
                End Try
            End Get
        End Property
    End Class

End Namespace
