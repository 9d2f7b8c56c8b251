''' <summary>
''' Holds the shared global state of an Inventor add-in and the helpers that act on it. That state
''' covers the application reference, settings, the encryptor, the current selection, material lists
''' and the hosted dockable window. The property helpers read and write document property sets by
''' name, and the writers first skip any file flagged as write-protected. SelDoc and MultiSelDocs
''' are mutually exclusive: setting one clears the other. CheckLizenz gates use through a trial
''' expiry stored encrypted in a .dat file and a license code tied to this machine's MAC addresses
''' and the assembly name, kept in a .lic file. CreateWindow and the OnHide handler manage the
''' dockable grid window's visibility.
''' </summary>
Module General

    ''' <summary>
    ''' Settings store. formClosing writes the window's visibility into it under OPTIONS.
    ''' </summary>
    Public MySetting As XMLSettings.XMLSettings
    ''' <summary>
    ''' Must be assigned before ReadMaterial, CreateWindow or CheckLizenz is called, since each
    ''' dereferences it directly.
    ''' </summary>
    Public oApp As Inventor.Application
    ''' <summary>
    ''' Encrypts and decrypts the .dat and .lic contents in CheckLizenz, so it must be set before
    ''' that runs.
    ''' </summary>
    Public TDes As XMLSettings.TripleDES

    Public blchkUpdate As Boolean
    Public frm As MainForm
    Public blchkrec As Boolean
    Public blIdw As Boolean
    Public bldwg As Boolean
    Public blboth As Boolean
    Public blchkover As Boolean
    Public fileType As String = Nothing

    Public oUserInterfaceMgr As Inventor.UserInterfaceManager

    Public oWindow As Inventor.DockableWindow = Nothing

    Public m_SelDoc As Inventor.Document

    Public Multiselect As Boolean
    ''' <summary>
    ''' Backing fields for SelDoc and MultiSelDocs. Assign through the properties so only one
    ''' selection form is set at a time.
    ''' </summary>
    Public m_MultSelDocs() As Inventor.ComponentOccurrence

    ''' <summary>
    ''' The property set lookup only serves as a presence test: a document without that set makes
    ''' Item throw, and the result is False. Otherwise the part's content-member flag decides.
    ''' </summary>
    Public Function IsNormteil(ByVal pdoc As Inventor.PartDocument) As Boolean
        Dim partDef As Inventor.PartComponentDefinition
        Dim pset As Inventor.PropertySet = Nothing
        Try
            pset = pdoc.PropertySets.Item("{B9600981-DEE8-4547-8D7C-E525B3A1727A}")
        Catch
            Return False
        End Try
        partDef = pdoc.ComponentDefinition
        Return partDef.IsContentMember
    End Function
    ''' <summary>
    ''' Also returns False for any document that is not a part, so assemblies and drawings never
    ''' count here.
    ''' </summary>
    Public Function IsNormteil(ByVal doc As Inventor.Document) As Boolean
        Dim pset As Inventor.PropertySet = Nothing
        Try
            pset = doc.PropertySets.Item("{B9600981-DEE8-4547-8D7C-E525B3A1727A}")
        Catch
            Return False
        End Try
        If doc.DocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject Then
            Dim partDef As Inventor.PartComponentDefinition
            ' This implicit conversion is only reached after the type check above has confirmed a
            ' part document.
            Dim pdoc As Inventor.PartDocument = doc
            partDef = pdoc.ComponentDefinition
            Return partDef.IsContentMember
        End If
        Return False
    End Function
    ''' <summary>
    ''' The property set is looked up on the referenced document, but the flag is read from the
    ''' occurrence's own definition.
    ''' </summary>
    Public Function IsNormteil(ByVal occ As Inventor.ComponentOccurrence) As Boolean
        Dim partDef As Inventor.PartComponentDefinition
        Dim pset As Inventor.PropertySet = Nothing
        Try
            pset = occ.ReferencedDocumentDescriptor.ReferencedDocument.PropertySets.Item("{B9600981-DEE8-4547-8D7C-E525B3A1727A}")
        Catch
            Return False
        End Try
        partDef = occ.Definition
        Return partDef.IsContentMember
    End Function
    ''' <summary>
    ''' Setting a single document clears the multi-selection. For example, after three occurrences
    ''' were selected, assigning SelDoc leaves MultiSelDocs as Nothing.
    ''' </summary>
    Public Property SelDoc() As Inventor.Document
        Get
            Return m_SelDoc
        End Get
        Set(ByVal value As Inventor.Document)
            m_SelDoc = value
            m_MultSelDocs = Nothing
        End Set
    End Property
    Public Property MultiSelDocs() As Inventor.ComponentOccurrence()
        Get
            Return m_MultSelDocs
        End Get
        Set(ByVal value As Inventor.ComponentOccurrence())
            m_MultSelDocs = value
            m_SelDoc = Nothing
        End Set
    End Property
    ''' <summary>
    ''' MaterialArray and MaterialAssetArray are parallel: index i in both refers to the same asset.
    ''' </summary>
    Public MaterialArray As String() = Nothing
    Public MaterialAssetArray As Inventor.MaterialAsset() = Nothing
    Public Sub ReadMaterial()
        ' Any error leaves both arrays filled only up to the failing asset, and the caller gets no
        ' signal.
        Try
            Dim alib As Inventor.AssetLibrary = Nothing
            Dim i As Integer
            Dim mta As Inventor.MaterialAsset = Nothing
            alib = oApp.ActiveMaterialLibrary
            ' With an empty library Count is 0, so ReDim to -1 yields zero-length arrays rather
            ' than Nothing.
            ReDim MaterialArray(alib.MaterialAssets.Count - 1)
            ReDim MaterialAssetArray(alib.MaterialAssets.Count - 1)
            For Each mta In alib.MaterialAssets
                MaterialArray(i) = mta.DisplayName
                MaterialAssetArray(i) = mta
                i = i + 1
            Next
        Catch ex As Exception

        End Try


    End Sub

#Region "UDPs"
    ''' <summary>
    ''' Returns the value as text. It returns Nothing when either argument is Nothing, when the set
    ''' or the property is missing, or when the value is Nothing, because ToString then throws and
    ''' is caught.
    ''' </summary>
    Public Function GetUDP(ByRef d As Inventor.Document, ByVal Name As String) As String
        If Not Name Is Nothing And Not d Is Nothing Then
            Try
                Return d.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}").Item(Name).Value.ToString
            Catch
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function


    Public Sub DeleteUDP(ByRef d As Inventor.Document, ByVal Name As String)
        ' Write-protected files are left untouched. AndAlso keeps FullFileName from being read on
        ' a Nothing document.
        If d IsNot Nothing AndAlso XMLSettings.Helper.IssWriteProtection(d.FullFileName) Then Exit Sub
        If Not Name Is Nothing And Not d Is Nothing Then
            Try
                ' Deleting a name that does not exist throws, and the empty catch turns that into
                ' a no-op.
                d.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}").Item(Name).Delete()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A Nothing value changes nothing. It does not delete the property; use DeleteUDP for that.
    ''' </summary>
    Public Sub SetUDP(ByRef d As Inventor.Document, ByVal Name As String, ByVal value As String)
        If d IsNot Nothing AndAlso XMLSettings.Helper.IssWriteProtection(d.FullFileName) Then Exit Sub
        If Not value Is Nothing Then
            If Not Name Is Nothing And Not d Is Nothing Then
                Try
                    ' Add is tried first. If the name already exists, Add throws and the catch
                    ' overwrites the existing value instead. An error inside the catch propagates
                    ' to the caller.
                    d.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}").Add(value, Name)
                Catch
                    d.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}").Item(Name).Value = value
                End Try
            End If
        End If
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Generic reader: the caller passes the property set name or id, with the same
    ''' Nothing-on-failure rules as GetUDP.
    ''' </summary>
    Public Function GetProperty(ByRef d As Inventor.Document, ByVal Propertyset As String, ByVal Name As String) As String
        If Not Propertyset Is Nothing And Not Name Is Nothing And Not d Is Nothing Then
            Try
                Return d.PropertySets.Item(Propertyset).Item(Name).Value.ToString
            Catch
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Same add-then-overwrite scheme as SetUDP, but the overwrite is wrapped too, so any failure
    ''' here is silent.
    ''' </summary>
    Public Sub SetProperty(ByRef d As Inventor.Document, ByVal Propertyset As String, ByVal Name As String, ByVal value As String)
        If d IsNot Nothing AndAlso XMLSettings.Helper.IssWriteProtection(d.FullFileName) Then Exit Sub
        If Not Propertyset Is Nothing Then
            If Not value Is Nothing Then
                If Not Name Is Nothing And Not d Is Nothing Then
                    Try
                        d.PropertySets.Item(Propertyset).Add(value, Name)
                    Catch
                        Try
                            d.PropertySets.Item(Propertyset).Item(Name).Value = value
                        Catch ex As Exception

                        End Try
                    End Try
                End If
            End If
        End If
    End Sub
#End Region

    Public Gwin As MainForm
    Public Sub CreateWindow(ByVal visible As Boolean)
        ' The UI manager is fetched once and then reused.
        If oUserInterfaceMgr Is Nothing Then
            oUserInterfaceMgr = oApp.UserInterfaceManager
        End If
        ' The window and its form are created only once. Later calls only change visibility.
        If oWindow Is Nothing Then
            Try
                oWindow = oUserInterfaceMgr.DockableWindows.Add("Propertygrid", "GridInternalName", "iPropertys")

                Gwin = New MainForm
                Gwin.Show()

                ' The form's window handle becomes a child of the dockable window, so the grid
                ' form is displayed inside the panel.
                oWindow.AddChild(Gwin.Handle)
                ' Docking left and top is blocked. The window starts docked right with a minimum
                ' size of 250 by 267.
                oWindow.DisabledDockingStates = Inventor.DockingStateEnum.kDockLeft Or Inventor.DockingStateEnum.kDockTop
                oWindow.DockingState = Inventor.DockingStateEnum.kDockRight
                oWindow.SetMinimumSize(250, 267)
            Catch ex As Exception
            End Try
        End If
        ' Runs on every call, so passing False hides an existing window without destroying it.
        oWindow.Visible = visible
    End Sub
    ''' <summary>
    ''' Returns the trimmed file content, with the encoding detected from byte order marks, or
    ''' Nothing on any read error.
    ''' </summary>
    Public Function ReadFile(ByVal filename As String) As String
        Dim str As String = Nothing
        Try
            Dim reader As System.IO.StreamReader = Nothing
            reader = New System.IO.StreamReader(filename, True)
            str = reader.ReadToEnd.Trim
            reader.Close()
        Catch ex As Exception
        End Try
        Return str
    End Function
    Public Function CreateFile(ByVal text As String, ByVal filename As String) As Boolean
        Try
            Dim writer As System.IO.StreamWriter = Nothing
            ' The old file is removed first, so the append-mode writer effectively writes only the
            ' new text.
            System.IO.File.Delete(filename)
            writer = New System.IO.StreamWriter(filename, True)
            writer.Write(text)
            writer.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Each MAC is prefixed with "_", so the result starts with an empty element. For two adapters
    ''' the string "_AABB.._CCDD.." splits to {"", "AABB..", "CCDD.."}. Adapters without a MAC make
    ''' ToString throw and are skipped.
    ''' </summary>
    Public Function GetMacAdress() As String()
        Dim macadress As String = Nothing
        Try
            Dim mc As System.Management.ManagementClass = Nothing
            Dim mo As System.Management.ManagementObject = Nothing
            Dim moc As System.Management.ManagementObjectCollection
            mc = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
            moc = mc.GetInstances
            For Each mo In moc
                Try
                    macadress = macadress & "_" & mo("MacAddress").ToString.Replace(":", "").ToUpper

                Catch ex As Exception
                End Try
            Next
            Return macadress.Split("_")
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Public IsStarted As Boolean
    ''' <summary>
    ''' Steps run in this order: the exact version match, the domain shortcut, the .dat expiry (a
    ''' missing file means False), a stored .lic matching a MAC and the assembly name, and finally
    ''' the expiry check. After the trial has expired, the user is prompted for a code, and a valid
    ''' one is saved to .lic.
    ''' </summary>
    Public Function CheckLizenz(ByVal Softwareversion As String, Optional ByVal anzahlTage As Integer = 30) As Boolean
        '
        '   Anzahl Tage gibt an für wie lange die Testphase geht, auf  30 Tage festgelegt werden häufig
        '
        Dim mac As String = Nothing

        If oApp.SoftwareVersion.DisplayVersion <> Softwareversion Then
            MessageBox.Show("Falsche Softwareversion")
            Return False
        End If

        ' Users whose domain name contains this text, compared in lower case, skip all license
        ' checks.
        If Environment.UserDomainName.ToLower.Contains("exampleco") Then Return True
        Try
            Dim licensecrypt As String = Nothing
            Dim license As String = Nothing
            Dim MacAdressList() As String
            Try
                MacAdressList = GetMacAdress()
            Catch ex As Exception
                Return False
            End Try
            Dim exp As Date
            Dim today As Date = Date.Today.ToShortDateString
            ' The license and date files sit beside the assembly with the same base name, so
            ' iGrid.dll maps to iGrid.lic and iGrid.dat.
            Dim licensfile As String = Reflection.Assembly.GetExecutingAssembly.Location.Replace(".dll", ".lic").Replace(".exe", ".lic")
            Dim datfile As String = Reflection.Assembly.GetExecutingAssembly.Location.Replace(".dll", ".dat").Replace(".exe", ".dat")
            ' The assembly's simple name, which a license text must contain alongside one MAC
            ' address.
            Dim filename As String = Reflection.Assembly.GetExecutingAssembly.GetName.Name
            Dim lizenzInfo As String
            Try
                If System.IO.File.Exists(datfile) Then
                    Try
                        Dim exp_str As String = TDes.Decrypt(ReadFile(datfile))
                        If exp_str = "FIRST" Then            'Wird einmalig als Testlaufzeit eingetragen
                            ' The marker starts the trial. With anzahlTage 30, today plus 30 days
                            ' is written back encrypted, replacing the marker, and this first run
                            ' returns True.
                            CreateFile(TDes.Encrypt(today.AddDays(anzahlTage).ToString("d")), datfile)
                            exp = today.AddDays(anzahlTage)
                            Return True
                        Else
                            ' Implicit String-to-Date conversion using the current culture. A
                            ' parse failure is caught and returns False.
                            exp = exp_str   'Standardablauf
                        End If
                    Catch ex As Exception
                        Return False
                    End Try
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False              'Fehler beim Lesen der Datei=Error
            End Try
            If System.IO.File.Exists(licensfile) Then
                Try
                    ' A failed decryption leaves license as Nothing. Contains then throws in the
                    ' loop below, the error is caught, and control falls through to the expiry
                    ' check.
                    licensecrypt = ReadFile(licensfile)
                    license = TDes.Decrypt(licensecrypt)  'Lizenzcode lesen und entschlüsseln
                Catch
                End Try
                Try
                    For Each mac In MacAdressList
                        ' Skips the empty first element that GetMacAdress always produces.
                        If mac.Length > 0 Then
                            If license.Contains(mac) Then
                                If license.Contains(filename) Then
                                    Return True
                                End If
                            End If
                        End If
                    Next
                Catch
                End Try

            End If
            ' On the expiry day itself (exp equals today) the trial still passes, reporting 0 days
            ' left.
            If exp < today Then
                Try
                    licensecrypt = InputBox("Die Testphase von " & anzahlTage & " Tagen ist abgelaufen, geben Sie bitte den Lizenzcode ein", "Lizenzcode")
                    license = TDes.Decrypt(licensecrypt)  'Lizenzcode lesen und entschlüsseln
                Catch ex As Exception
                    MessageBox.Show("Lizenzcode ist nicht korrekt")
                    lizenzInfo = "Testphase: abgelaufen"
                    Return False
                End Try

                For Each mac In MacAdressList
                    If mac.Length > 0 Then
                        If license.Contains(mac) Then
                            If license.Contains(filename) Then
                                ' A valid entered code is stored, so the next start passes in the
                                ' .lic block above without prompting.
                                CreateFile(licensecrypt, licensfile)
                                lizenzInfo = licensecrypt
                                Return True
                            End If
                        End If
                    End If
                Next
                MessageBox.Show("Lizenzcode ist nicht korrekt")
                lizenzInfo = "Testphase: abgelaufen"
                ' The MAC text from TDes is put on the clipboard so the user can pass it on when
                ' requesting a code.
                Dim mav As String = TDes.GetMacAdress(False)
                My.Computer.Clipboard.SetText(mav)
                MessageBox.Show("Die NetzwerkID(MacAdresse):" & vbNewLine & mav & vbNewLine & "befindet sich jetzt in Ihrem Zwischenspeicher")
                Return False
            Else
                ' For example, an expiry 10 days ahead gives "Testphase: noch 10 Tage".
                lizenzInfo = "Testphase: noch " & exp.Subtract(today).Days.ToString & " Tage"
                Return True
            End If


        Catch ex As Exception

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Fires only once dockablewindowevents has been assigned. Hiding the window persists Visible
    ''' as False and clears IsStarted.
    ''' </summary>
    Sub formClosing(ByVal DockableWindow As Inventor.DockableWindow, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles dockablewindowevents.OnHide
        MySetting.SetValue("OPTIONS", "Visible", "False")
        IsStarted = False
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clause on formClosing subscribe automatically whenever an events
    ''' object is assigned here.
    ''' </summary>
    Public WithEvents dockablewindowevents As Inventor.DockableWindowsEvents

    Public LicInfo As String = Nothing
    Public Matload As Boolean
    Public blLassEvent As Boolean
    Public style As DevComponents.DotNetBar.ElementStyle
    Public MaterialCell As DevComponents.AdvTree.Cell

    Private Const WM_GETTEXT As Long = &HD

    Public FavArray() As String
    Public ExpArray() As String
End Module
