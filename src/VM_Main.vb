Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Json
Imports Autodesk.Revit.DB
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Syncfusion.UI.Xaml.TreeView.Engine

''' <summary>
''' The palette's view model (resource MyViewModelInstance, also held in SharedVM): sign-in state,
''' tabs, status bar, the specification list and detail trees, and the keynote edits sent to the API.
''' </summary>
Public Class VM_Main
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Bindings of the palette listen here; each setter raises the event with its own property
    ''' name.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Sub RaisedOnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#Region "Sign-in, tabs and status"
    Private _LoggedIn As Boolean
    Property LoggedIn As Boolean
        Get
            Return _LoggedIn
        End Get
        Set(value As Boolean)
            _LoggedIn = value
            RaisedOnPropertyChanged("LoggedIn")
        End Set
    End Property

    ''' <summary>
    ''' Holds SessionToken and VersionKey, sent with every API request, and the case settings that
    ''' the one-argument formatCaseString reads through SharedVM.
    ''' </summary>
    Private _Mk_Credentials As New Cl_Credentials
    Property Mk_Credentials As Cl_Credentials
        Get
            Return _Mk_Credentials
        End Get
        Set(value As Cl_Credentials)
            _Mk_Credentials = value
            RaisedOnPropertyChanged("Mk_Credentials")
        End Set
    End Property

    Private _Set_MkCredentials_Visible As Visibility = Visibility.Visible
    Property Set_MkCredentials_Visible As Visibility
        Get
            Return _Set_MkCredentials_Visible
        End Get
        Set(value As Visibility)
            _Set_MkCredentials_Visible = value
            RaisedOnPropertyChanged("Set_MkCredentials_Visible")
        End Set
    End Property

    Private _SelectedTabIndex As Integer
    Property SelectedTabIndex As Integer
        Get
            Return _SelectedTabIndex
        End Get
        Set(value As Integer)
            _SelectedTabIndex = value
            RaisedOnPropertyChanged("SelectedTabIndex")
        End Set
    End Property

    ''' <summary>
    ''' SendKeynote writes its failure message here.
    ''' </summary>
    Private _Status As String = ""
    Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            _Status = value
            RaisedOnPropertyChanged("Status")
        End Set
    End Property

    Private _PBarVisibility As Visibility = Visibility.Hidden
    Property PBarVisibility As Visibility
        Get
            Return _PBarVisibility
        End Get
        Set(value As Visibility)
            _PBarVisibility = value
            RaisedOnPropertyChanged("PBarVisibility")
        End Set
    End Property

    Private _StatusBarViz As Visibility = Visibility.Visible
    Property StatusBarViz As Visibility
        Get
            Return _StatusBarViz
        End Get
        Set(value As Visibility)
            _StatusBarViz = value
            RaisedOnPropertyChanged("StatusBarViz")
        End Set
    End Property

    Private _TopLabel As String = ""
    Property TopLabel As String
        Get
            Return _TopLabel
        End Get
        Set(value As String)
            _TopLabel = value
            RaisedOnPropertyChanged("TopLabel")
        End Set
    End Property

    Private _SpecSearch As Boolean
    Property SpecSearch As Boolean
        Get
            Return _SpecSearch
        End Get
        Set(value As Boolean)
            _SpecSearch = value
            RaisedOnPropertyChanged("SpecSearch")
        End Set
    End Property

    Private _SpecDetailSearch As Boolean
    Property SpecDetailSearch As Boolean
        Get
            Return _SpecDetailSearch
        End Get
        Set(value As Boolean)
            _SpecDetailSearch = value
            RaisedOnPropertyChanged("SpecDetailSearch")
        End Set
    End Property

    ''' <summary>
    ''' Set by CompareWithRevit; modifyKeynote and addKeynote set it to False after a successful
    ''' change.
    ''' </summary>
    Private _IsUpToDate As Boolean
    Property IsUpToDate As Boolean
        Get
            Return _IsUpToDate
        End Get
        Set(value As Boolean)
            _IsUpToDate = value
            RaisedOnPropertyChanged("IsUpToDate")
        End Set
    End Property

    ''' <summary>
    ''' When True, GenerateSpecDetailSource tries the cached "&lt;specGUID&gt;.json" before calling
    ''' the API.
    ''' </summary>
    Private _UseCache As Boolean
    Property UseCache As Boolean
        Get
            Return _UseCache
        End Get
        Set(value As Boolean)
            _UseCache = value
            RaisedOnPropertyChanged("UseCache")
        End Set
    End Property

    Private _IsNotFamilyDoc As Boolean = True
    Property IsNotFamilyDoc As Boolean
        Get
            Return _IsNotFamilyDoc
        End Get
        Set(value As Boolean)
            _IsNotFamilyDoc = value
            RaisedOnPropertyChanged("IsNotFamilyDoc")
        End Set
    End Property

    ''' <summary>
    ''' setTabTextColor reads this to choose the tab header colours.
    ''' </summary>
    Private _RevitDarkMode As Boolean
    Property RevitDarkMode As Boolean
        Get
            Return _RevitDarkMode
        End Get
        Set(value As Boolean)
            _RevitDarkMode = value
            RaisedOnPropertyChanged("RevitDarkMode")
        End Set
    End Property

    ''' <summary>
    ''' "Element", "Material" or "User": the keynote command a drop posts.
    ''' </summary>
    Private _UserSelectedKNType As String = "Element"
    Property UserSelectedKNType As String
        Get
            Return _UserSelectedKNType
        End Get
        Set(value As String)
            _UserSelectedKNType = value
            RaisedOnPropertyChanged("UserSelectedKNType")
        End Set
    End Property

    ''' <summary>
    ''' 0 exports text, any other value .xls.
    ''' </summary>
    Private _ExportTypeSelected As Integer = 0
    Property ExportTypeSelected As Integer
        Get
            Return _ExportTypeSelected
        End Get
        Set(value As Integer)
            _ExportTypeSelected = value
            RaisedOnPropertyChanged("ExportTypeSelected")
        End Set
    End Property

    ' Context-menu states of the detail tree, held in an RMC_MenuItems.
    Public RMC_MenuItems As New RMC_MenuItems
    ''' <summary>
    ''' These three properties forward to the RMC_MenuItems fields; setting a field directly raises
    ''' no change notification.
    ''' </summary>
    Property RMC_Edit As Boolean
        Get
            Return RMC_MenuItems.Edit
        End Get
        Set(value As Boolean)
            RMC_MenuItems.Edit = value
            RaisedOnPropertyChanged("RMC_Edit")
        End Set
    End Property
    Property RMC_Delete As Boolean
        Get
            Return RMC_MenuItems.Delete
        End Get
        Set(value As Boolean)
            RMC_MenuItems.Delete = value
            RaisedOnPropertyChanged("RMC_Delete")
        End Set
    End Property
    Property RMC_Reinstate As Boolean
        Get
            Return RMC_MenuItems.Reinstate
        End Get
        Set(value As Boolean)
            RMC_MenuItems.Reinstate = value
            RaisedOnPropertyChanged("RMC_Reinstate")
        End Set
    End Property
#End Region

#Region "Specification data and trees"
    Private _Mk_SpecSummary As NS_SpecSummary.SpecSummary
    Property Mk_SpecSummary As NS_SpecSummary.SpecSummary
        Get
            Return _Mk_SpecSummary
        End Get
        Set(value As NS_SpecSummary.SpecSummary)
            _Mk_SpecSummary = value
            RaisedOnPropertyChanged("Mk_SpecSummary")
        End Set
    End Property

    ''' <summary>
    ''' The deserialized specification. The detail nodes hold objects of this graph as
    ''' MkRawNodeData, so edits made to them change what SaveSpecToCache writes.
    ''' </summary>
    Private _SpecDataRoot As NS_SpecData.SpecDataRoot
    Property SpecDataRoot As NS_SpecData.SpecDataRoot
        Get
            Return _SpecDataRoot
        End Get
        Set(value As NS_SpecData.SpecDataRoot)
            _SpecDataRoot = value
            RaisedOnPropertyChanged("SpecDataRoot")
        End Set
    End Property

    ''' <summary>
    ''' Used as the cache file name and in the API URLs.
    ''' </summary>
    Private _SelectedSpecGUID As String = ""
    Property SelectedSpecGUID As String
        Get
            Return _SelectedSpecGUID
        End Get
        Set(value As String)
            _SelectedSpecGUID = value
            RaisedOnPropertyChanged("SelectedSpecGUID")
        End Set
    End Property

    Private _SelectedProjectInfo As Cl_SelectedProject
    Property SelectedProjectInfo As Cl_SelectedProject
        Get
            Return _SelectedProjectInfo
        End Get
        Set(value As Cl_SelectedProject)
            _SelectedProjectInfo = value
            RaisedOnPropertyChanged("SelectedProjectInfo")
        End Set
    End Property

    ''' <summary>
    ''' GenerateSpecDetailSource sets this and the unfiltered property to the same collection
    ''' instance.
    ''' </summary>
    Private _MkNodeInfo_SpecSummary As ObservableCollection(Of NodeData_SpecSummary)
    Property MkNodeInfo_SpecSummary As ObservableCollection(Of NodeData_SpecSummary)
        Get
            Return _MkNodeInfo_SpecSummary
        End Get
        Set(value As ObservableCollection(Of NodeData_SpecSummary))
            _MkNodeInfo_SpecSummary = value
            RaisedOnPropertyChanged("MkNodeInfo_SpecSummary")
        End Set
    End Property

    Private _MkNodeInfo_SpecSummaryUnFiltered As ObservableCollection(Of NodeData_SpecSummary)
    Property MkNodeInfo_SpecSummaryUnFiltered As ObservableCollection(Of NodeData_SpecSummary)
        Get
            Return _MkNodeInfo_SpecSummaryUnFiltered
        End Get
        Set(value As ObservableCollection(Of NodeData_SpecSummary))
            _MkNodeInfo_SpecSummaryUnFiltered = value
            RaisedOnPropertyChanged("MkNodeInfo_SpecSummaryUnFiltered")
        End Set
    End Property

    Private _MkNodeInfo_SpecDetail As ObservableCollection(Of NodeData_SpecDetail)
    Property MkNodeInfo_SpecDetail As ObservableCollection(Of NodeData_SpecDetail)
        Get
            Return _MkNodeInfo_SpecDetail
        End Get
        Set(value As ObservableCollection(Of NodeData_SpecDetail))
            _MkNodeInfo_SpecDetail = value
            RaisedOnPropertyChanged("MkNodeInfo_SpecDetail")
        End Set
    End Property

    Private _MkNodeInfo_SpecDetailUnFiltered As ObservableCollection(Of NodeData_SpecDetail)
    Property MkNodeInfo_SpecDetailUnFiltered As ObservableCollection(Of NodeData_SpecDetail)
        Get
            Return _MkNodeInfo_SpecDetailUnFiltered
        End Get
        Set(value As ObservableCollection(Of NodeData_SpecDetail))
            _MkNodeInfo_SpecDetailUnFiltered = value
            RaisedOnPropertyChanged("MkNodeInfo_SpecDetailUnFiltered")
        End Set
    End Property

    ''' <summary>
    ''' The NZBC documents tree of tab 4.
    ''' </summary>
    Private _MkNodeInfo_NZBC As ObservableCollection(Of NodeData_NZStandards)
    Property MkNodeInfo_NZBC As ObservableCollection(Of NodeData_NZStandards)
        Get
            Return _MkNodeInfo_NZBC
        End Get
        Set(value As ObservableCollection(Of NodeData_NZStandards))
            _MkNodeInfo_NZBC = value
            RaisedOnPropertyChanged("MkNodeInfo_NZBC")
        End Set
    End Property
#End Region

#Region "Specification detail"
    ' NodeStyle codes read by the Font*SpecDetail converters.
    Private Const StyleChapter As Integer = 0
    Private Const StyleSection As Integer = 1
    Private Const StyleClause As Integer = 2
    Private Const StyleKeynote As Integer = 3
    ''' <summary>
    ''' A soft-deleted node takes this style whatever its own style is, in NewNode and in
    ''' modifyKeynote.
    ''' </summary>
    Private Const StyleDeleted As Integer = 5
    Private Const StylePlaceholder As Integer = 6

    ''' <summary>
    ''' Loads the selected specification (the cache when UseCache and cached, else the API, then
    ''' cached), builds the detail tree and kn_NextGenDoc, compares them with the document's keynote
    ''' table and restores the saved expand state. Failures are logged.
    ''' </summary>
    Public Async Function GenerateSpecDetailSource() As Task
        ' Steps that ran before a failure stay done: for example SpecDataRoot may already be
        ' replaced while the trees still show the previous specification.
        Try
            ' Read once, so the cache write and the expand-state restore after the await use the
            ' same GUID.
            Dim specGUID As String = SelectedSpecGUID
            Dim json As String = Nothing
            ' readFromCache returns Nothing for a missing file, which makes json Nothing and sends
            ' the request to the API.
            If UseCache Then json = readFromCache(specGUID & ".json")
            Dim fromApi = json Is Nothing
            If fromApi Then
                Using client As New HttpClient
                    client.DefaultRequestHeaders.Add("sessionKey", Mk_Credentials.SessionToken)
                    ' GetStringAsync throws on a non-success status, so a refused request ends in
                    ' the Catch and nothing is cached.
                    json = Await client.GetStringAsync(mkAPIAddress & "/mk3/spec-data/" & specGUID & "?versionKey=" & Mk_Credentials.VersionKey)
                End Using
            End If
            SpecDataRoot = JsonConvert.DeserializeObject(Of NS_SpecData.SpecDataRoot)(json)

            Dim tree = BuildSpecDetail(SpecDataRoot)
            ' Cached once it has built a tree.
            If fromApi Then writeToCache(specGUID & ".json", json)
            ' kn_NextGenDoc is shared module state; it is refilled in tree order: each node's row,
            ' its second-line row, then its children.
            kn_NextGenDoc.Clear()
            For Each n In tree
                ' Top-level nodes get parent "Root" at depth 0, so chapters are depth 0, sections
                ' 1, clauses 2 and keynotes 3.
                AddKnRows(n, "Root", 0, False)
            Next
            ' Filters restart from the new tree.
            MkNodeInfo_SpecDetail = tree
            MkNodeInfo_SpecDetailUnFiltered = tree
            ' Runs after AddKnRows because it reads the rows stored on the nodes and in
            ' kn_NextGenDoc.
            CompareWithRevit(tree)
            Call New MKJsonUtils().RefreshTreeViewExpandData(specGUID, Me)
        Catch ex As Exception
            Logger("GenerateSpecDetailSource failed: " & ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Nothing becomes ""; other text takes the signed-in user's case preference.
    ''' </summary>
    Private Shared Function Fmt(text As String) As String
        If text Is Nothing Then Return ""
        Return formatCaseString(text)
    End Function

    ''' <summary>
    ''' Without hasChildren SubNodes stays Nothing, which is why the tree walks below check for
    ''' Nothing.
    ''' </summary>
    Private Shared Function NewNode(number As String, title As String, lineTwo As String, pNumber As String, raw As Object, style As Integer, softDeleted As Boolean, hasChildren As Boolean) As NodeData_SpecDetail
        Dim n As New NodeData_SpecDetail With {.Number = number, .Title = title, .LineTwoText = lineTwo, .pNodeNumber = pNumber,
                                               .MkRawNodeData = raw, .NodeStyle = If(softDeleted, StyleDeleted, style), .IsSoftDeleted = softDeleted}
        If hasChildren Then n.SubNodes = New ObservableCollection(Of NodeData_SpecDetail)
        Return n
    End Function

    ''' <summary>
    ''' Number is the keynote's id and the parent its clause's number; Title is "id text" with
    ''' formatted text.
    ''' </summary>
    Private Shared Function KeynoteNode(kn As NS_SpecData.Keynotes, clauseNumber As String) As NodeData_SpecDetail
        Return NewNode(kn.keynoteID_Dortedex, kn.keynoteID_Dortedex & " " & Fmt(kn.keynoteText), Fmt(kn.keynoteText2), clauseNumber, kn, StyleKeynote, kn.isSoftDeleted, False)
    End Function

    ''' <summary>
    ''' The node's pNodeNumber is "ProjectKeynote", but its table row takes the group node's Number
    ''' as parent (see AddKnRows).
    ''' </summary>
    Private Shared Function CustomNode(ck As NS_SpecData.Keynotes_Custom) As NodeData_SpecDetail
        Return NewNode(ck.keynoteID_Custom, ck.keynoteID_Custom & " " & Fmt(ck.keynoteText_Custom), Fmt(ck.keynoteText2_Custom), "ProjectKeynote", ck, StyleKeynote, ck.isSoftDeleted_Custom, False)
    End Function

    ''' <summary>
    ''' Chapters, sections, clauses and their keynotes, each Title starting with its Number; an
    ''' "Add Keynote" row ends each clause, and the project keynotes group comes last with an
    ''' "Add Custom Note" row.
    ''' </summary>
    Private Function BuildSpecDetail(root As NS_SpecData.SpecDataRoot) As ObservableCollection(Of NodeData_SpecDetail)
        Dim tree As New ObservableCollection(Of NodeData_SpecDetail)
        Dim sd = root.data.specData
        For Each ch In sd.chapters
            ' The chapter title starts with its letter, the chapter's number.
            Dim chNode = NewNode(ch.chapterTitle.Substring(0, 1), ch.chapterTitle, "", Nothing, Nothing, StyleChapter, False, True)
            For Each sc In ch.sections
                ' The chapter title is used as typed, while sections go through Fmt. Example:
                ' section "B1" titled "Structure" with case code "3" gives Title "B1 STRUCTURE",
                ' parent number the chapter letter.
                Dim scNode = NewNode(sc.sectionNumber, sc.sectionNumber & " " & Fmt(sc.sectionTitle), "", chNode.Number, Nothing, StyleSection, False, True)
                For Each cl In sc.clauses
                    ' The clause keeps its Claus as raw data, which gives its row a GUID and the
                    ' "Element" type; its keynoteText2 becomes the second line.
                    Dim clNode = NewNode(cl.clauseNumber, cl.clauseNumber & " " & Fmt(cl.keynoteText), Fmt(cl.keynoteText2), scNode.Number, cl, StyleClause, False, True)
                    For Each kn In cl.keynotes
                        clNode.SubNodes.Add(KeynoteNode(kn, clNode.Number))
                    Next
                    ' The placeholder's Number is its own text, which is how IsPlaceholder
                    ' recognises it.
                    clNode.SubNodes.Add(NewNode("Add Keynote", "Add Keynote", "", clNode.Number, Nothing, StylePlaceholder, False, False))
                    scNode.SubNodes.Add(clNode)
                Next
                chNode.SubNodes.Add(scNode)
            Next
            tree.Add(chNode)
        Next

        ' The group title goes through Fmt and is also its Number, so the parent written for
        ' project keynote rows follows the case setting, e.g. "PROJECT KEYNOTES" with code "3".
        Dim pk = Fmt("Project Keynotes")
        Dim pkNode = NewNode(pk, pk, "", Nothing, Nothing, StyleChapter, False, True)
        For Each ck In sd.keynotes_Custom
            pkNode.SubNodes.Add(CustomNode(ck))
        Next
        pkNode.SubNodes.Add(NewNode("Add Custom Note", "Add Custom Note", "", "ProjectKeynote", Nothing, StylePlaceholder, False, False))
        tree.Add(pkNode)
        Return tree
    End Function

    Private Shared Function IsPlaceholder(n As NodeData_SpecDetail) As Boolean
        ' Placeholders get no keynote row, and addKeynote inserts new nodes before them.
        Return n.Number = "Add Keynote" Or n.Number = "Add Custom Note"
    End Function

    ''' <summary>
    ''' Chapters, sections, the project keynotes group and placeholders carry no raw data and give
    ''' "".
    ''' </summary>
    Private Shared Function RawGUID(raw As Object) As String
        If TypeOf raw Is NS_SpecData.Keynotes Then Return CType(raw, NS_SpecData.Keynotes).keynoteGUID
        If TypeOf raw Is NS_SpecData.Claus Then Return CType(raw, NS_SpecData.Claus).clauseGUID
        If TypeOf raw Is NS_SpecData.Keynotes_Custom Then Return CType(raw, NS_SpecData.Keynotes_Custom).keynoteGUID_Custom
        Return ""
    End Function

    ''' <summary>
    ''' Nodes without raw data become "Group" rows, others "Element". KeynoteText2 is the node's
    ''' second line, on the second-line row as well.
    ''' </summary>
    Private Shared Function NewRow(number As String, text As String, parent As String, n As NodeData_SpecDetail, deleted As Boolean) As cl_kn_NextGenDoc
        Return New cl_kn_NextGenDoc With {.KeynoteNo = number, .KeynoteText = text, .KeynoteText2 = n.LineTwoText, .KeynoteParant = parent,
                                          .KeynoteGUID = RawGUID(n.MkRawNodeData), .KeynoteType = If(n.MkRawNodeData Is Nothing, "Group", "Element"),
                                          .KeynoteDeleted = deleted}
    End Function

    ''' <summary>
    ''' The rows the export writes (key, text, parent; a second line as key + "." from the clause
    ''' level down), soft-deleted ones kept but marked deleted. The node keeps its own row.
    ''' </summary>
    Private Sub AddKnRows(n As NodeData_SpecDetail, parent As String, depth As Integer, parentDeleted As Boolean)
        If IsPlaceholder(n) Then Return
        ' Deletion passes down: under a soft-deleted node every row is marked deleted, though the
        ' children's own IsSoftDeleted stays False.
        Dim deleted = parentDeleted Or n.IsSoftDeleted
        ' Only the main row is stored on the node; the second-line row is found later by its
        ' number plus ".".
        n.cl_kn_NextGenDoc = NewRow(n.Number, n.Title, parent, n, deleted)
        kn_NextGenDoc.Add(n.cl_kn_NextGenDoc)
        ' Example: clause "B1/1" at depth 2 with second line "Detail" gives rows "B1/1" and
        ' "B1/1.", both with parent "B1"; a section at depth 1 gets no second line.
        If depth >= 2 AndAlso n.LineTwoText <> "" Then
            kn_NextGenDoc.Add(NewRow(n.Number & ".", n.LineTwoText, parent, n, deleted))
        End If
        If n.SubNodes IsNot Nothing Then
            For Each c In n.SubNodes
                ' Children's rows name this node's Number, not its Title, as parent.
                AddKnRows(c, n.Number, depth + 1, deleted)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A row is in sync when Revit's keynote table holds it with the same text and parent (or, when
    ''' deleted, does not hold it). Each node shows its rows' state; the palette is in sync when all
    ''' rows are and the table holds nothing else.
    ''' </summary>
    Private Sub CompareWithRevit(tree As IEnumerable(Of NodeData_SpecDetail))
        Dim doc = SharedUIApplication.ActiveUIDocument.Document
        Dim entries As New Dictionary(Of String, KeynoteEntry)
        ' Only KeynoteEntry entries are kept, keyed by Key; a repeated key keeps the last entry.
        For Each e As KeyBasedTreeEntry In KeynoteTable.GetKeynoteTable(doc).GetKeyBasedTreeEntries()
            Dim ke = TryCast(e, KeynoteEntry)
            If ke IsNot Nothing Then entries(ke.Key) = ke
        Next

        Dim rowOK As New Dictionary(Of cl_kn_NextGenDoc, Boolean)
        Dim liveKeys As New HashSet(Of String)
        Dim allOK = True
        For Each row As cl_kn_NextGenDoc In kn_NextGenDoc
            Dim ok As Boolean
            Dim ke As KeynoteEntry = Nothing
            ' A deleted row is in sync when the table no longer holds its number.
            If row.KeynoteDeleted Then
                ok = Not entries.ContainsKey(row.KeynoteNo)
            Else
                liveKeys.Add(row.KeynoteNo)
                ' An empty ParentKey counts as "Root", and the text must equal the row's text
                ' exactly, which is the node Title with its number. Example: "B1/1" is in sync
                ' only if the table has key "B1/1", the same text and parent "B1".
                ok = entries.TryGetValue(row.KeynoteNo, ke) AndAlso ke.KeynoteText = row.KeynoteText AndAlso
                     If(String.IsNullOrEmpty(ke.ParentKey), "Root", ke.ParentKey) = row.KeynoteParant
            End If
            rowOK(row) = ok
            allOK = allOK And ok
        Next
        ' Any table key that is not a live row also puts the palette out of sync, for example the
        ' key of a deleted row still in the table.
        IsUpToDate = allOK AndAlso entries.Keys.All(Function(k) liveKeys.Contains(k))

        ' Second-line rows by their number; GroupBy keeps ToDictionary from throwing when a number
        ' repeats.
        Dim byNumber = kn_NextGenDoc.Where(Function(r) r.KeynoteNo.EndsWith(".")).GroupBy(Function(r) r.KeynoteNo).ToDictionary(Function(g) g.Key, Function(g) g.First)
        Dim setState As Action(Of NodeData_SpecDetail) = Nothing
        ' Declared as Nothing first so that the lambda can call itself for the children.
        setState = Sub(n)
                       Dim upToDate = True
                       ' Nodes with no row, such as placeholders, show as in sync.
                       If n.cl_kn_NextGenDoc IsNot Nothing Then
                           upToDate = rowOK(n.cl_kn_NextGenDoc)
                           ' A node with a second line is in sync only when both of its rows are.
                           If byNumber.ContainsKey(n.Number & ".") Then upToDate = upToDate And rowOK(byNumber(n.Number & "."))
                       End If
                       n.UpToDate = upToDate
                       If n.SubNodes IsNot Nothing Then
                           For Each c In n.SubNodes
                               setState(c)
                           Next
                       End If
                   End Sub
        For Each n In tree
            setState(n)
        Next
    End Sub

    ''' <summary>
    ''' Nodes of both trees whose row carries this GUID, plus the given one.
    ''' </summary>
    Private Function NodesFor(node As TreeViewNode, guid As String) As List(Of NodeData_SpecDetail)
        Dim found As New List(Of NodeData_SpecDetail)
        ' The given node comes first, so modifyKeynote's nodes(0) is the clicked node when one is
        ' passed.
        If node IsNot Nothing Then found.Add(CType(node.Content, NodeData_SpecDetail))
        Dim walk As Action(Of IEnumerable(Of NodeData_SpecDetail)) = Nothing
        walk = Sub(nodes)
                   If nodes Is Nothing Then Return
                   For Each n In nodes
                       ' Contains keeps a node that both trees hold from being added twice.
                       If n.cl_kn_NextGenDoc IsNot Nothing AndAlso n.cl_kn_NextGenDoc.KeynoteGUID = guid AndAlso Not found.Contains(n) Then found.Add(n)
                       walk(n.SubNodes)
                   Next
               End Sub
        walk(MkNodeInfo_SpecDetail)
        walk(MkNodeInfo_SpecDetailUnFiltered)
        Return found
    End Function

    ''' <summary>
    ''' Sends a keynote request (header sessionKey, versionKey); the parsed answer when its state is
    ''' "1", else Nothing (logged).
    ''' </summary>
    Private Function SendKeynote(post As Boolean, path As String, body As Object) As JObject
        Try
            Using client As New HttpClient
                client.DefaultRequestHeaders.Add("sessionKey", Mk_Credentials.SessionToken)
                Dim url = mkAPIAddress & path & "?versionKey=" & Mk_Credentials.VersionKey
                ' post True sends POST, False sends PUT, with body as JSON; .Result blocks until
                ' the reply arrives.
                Dim response As HttpResponseMessage = If(post, client.PostAsJsonAsync(url, body).Result, client.PutAsJsonAsync(url, body).Result)
                ' Only status 200 with state "1" counts; a 200 with another state is logged as
                ' refused with status OK.
                If response.StatusCode = HttpStatusCode.OK Then
                    Dim answer = JObject.Parse(response.Content.ReadAsStringAsync().Result)
                    If answer("state")?.ToString = "1" Then Return answer
                End If
                Logger("Keynote request " & path & " refused: " & response.StatusCode.ToString)
            End Using
        Catch ex As Exception
            Logger("Keynote request " & path & " failed: " & ex.Message)
        End Try
        ' Every failure path reaches here; success has already returned.
        Status = "The keynote change was not saved."
        Return Nothing
    End Function

    Private Sub SaveSpecToCache()
        ' Writes the edited SpecDataRoot, so the next cached load rebuilds the tree with the
        ' change.
        writeToCache(SelectedSpecGUID & ".json", JsonConvert.SerializeObject(SpecDataRoot))
    End Sub

    ''' <summary>
    ''' Edits, soft-deletes or reinstates a keynote, clause or project keynote (PUT
    ''' /mk3/keynotes/&lt;guid&gt;). On success the node, its raw data, kn_NextGenDoc and the cache
    ''' follow, and the node and palette show out of sync until a refresh. node may be Nothing: the
    ''' nodes are then found by GUID.
    ''' </summary>
    Public Function modifyKeynote(node As TreeViewNode, guid As String, number As String, text As String, text2 As String, softDelete As Boolean, isCustom As Boolean) As Boolean
        ' Found by GUID in both trees, so every node showing this keynote changes together.
        Dim nodes = NodesFor(node, guid)
        ' Edit forms are filled from the node Title, which starts with the number.
        If nodes.Count > 0 AndAlso text IsNot Nothing AndAlso text.StartsWith(nodes(0).Number & " ", StringComparison.OrdinalIgnoreCase) Then text = text.Substring(nodes(0).Number.Length + 1)
        If text2 Is Nothing Then text2 = ""
        ' A keynote the nodes already hold as it is: nothing to send, and the sync state stays.
        If nodes.Count > 0 AndAlso nodes.All(Function(n) n.Number = number AndAlso n.Title = number & " " & Fmt(text) AndAlso n.LineTwoText = Fmt(text2) AndAlso n.IsSoftDeleted = softDelete) Then Return True

        ' The API gets the unformatted text; the nodes get it through Fmt below.
        Dim body = New With {.keynoteNumber = number, .keynoteText = text, .keynoteText2 = text2, .isSoftDeleted = softDelete, .isCustom = isCustom}
        ' On failure nothing local changes and False is returned.
        If SendKeynote(False, "/mk3/keynotes/" & guid, body) Is Nothing Then Return False

        For Each n In nodes
            ' Kept so the second-line row, still under the old number, can be found after
            ' renumbering.
            Dim oldNumber = n.Number
            If TypeOf n.MkRawNodeData Is NS_SpecData.Keynotes Then
                Dim kn = CType(n.MkRawNodeData, NS_SpecData.Keynotes)
                kn.keynoteText = text : kn.keynoteText2 = text2 : kn.isSoftDeleted = softDelete
            ElseIf TypeOf n.MkRawNodeData Is NS_SpecData.Claus Then
                Dim cl = CType(n.MkRawNodeData, NS_SpecData.Claus)
                ' Only the texts are written to a clause's raw data; its number and deletion reach
                ' the node and row only.
                cl.keynoteText = text : cl.keynoteText2 = text2
            ElseIf TypeOf n.MkRawNodeData Is NS_SpecData.Keynotes_Custom Then
                Dim ck = CType(n.MkRawNodeData, NS_SpecData.Keynotes_Custom)
                ' Only project keynotes store the new number in their raw data.
                ck.keynoteID_Custom = number : ck.keynoteText_Custom = text : ck.keynoteText2_Custom = text2 : ck.isSoftDeleted_Custom = softDelete
            End If
            n.Number = number
            n.Title = number & " " & Fmt(text)
            n.LineTwoText = Fmt(text2)
            n.IsSoftDeleted = softDelete
            n.NodeStyle = If(softDelete, StyleDeleted, If(TypeOf n.MkRawNodeData Is NS_SpecData.Claus, StyleClause, StyleKeynote))
            n.UpToDate = False

            Dim row = n.cl_kn_NextGenDoc
            If row IsNot Nothing Then
                ' The row's text is the Title with its number, as AddKnRows writes it;
                ' KeynoteModified marks the changed row.
                row.KeynoteNo = number : row.KeynoteText = n.Title : row.KeynoteText2 = n.LineTwoText
                row.KeynoteDeleted = softDelete : row.KeynoteModified = True
                ' The second line (number + ".") is kept for keynotes and clauses only.
                Dim line2 = kn_NextGenDoc.FirstOrDefault(Function(r) r.KeynoteNo = oldNumber & ".")
                ' Project keynotes never get a second line at build time (depth 1), and this keeps
                ' it so after an edit.
                If isCustom OrElse n.LineTwoText = "" Then
                    If line2 IsNot Nothing Then kn_NextGenDoc.Remove(line2)
                ElseIf line2 Is Nothing Then
                    Dim r2 = NewRow(number & ".", n.LineTwoText, row.KeynoteParant, n, softDelete)
                    r2.KeynoteModified = True
                    ' Placed right after the main row, the order AddKnRows uses.
                    kn_NextGenDoc.Insert(kn_NextGenDoc.IndexOf(row) + 1, r2)
                Else
                    line2.KeynoteNo = number & "." : line2.KeynoteText = n.LineTwoText : line2.KeynoteText2 = n.LineTwoText
                    line2.KeynoteDeleted = softDelete : line2.KeynoteModified = True
                End If
            End If
        Next
        SaveSpecToCache()
        IsUpToDate = False
        Return True
    End Function

    ''' <summary>
    ''' Adds a keynote under a clause, or a project keynote when isCustom (POST /mk3/keynotes). On
    ''' success the answer's keynote joins the tree before the placeholder row, the raw data,
    ''' kn_NextGenDoc and the cache, out of sync until a refresh.
    ''' </summary>
    Public Function addKeynote(parentNode As TreeViewNode, number As String, text As String, text2 As String, isCustom As Boolean) As Boolean
        ' The parent is a clause for a keynote, or the project keynotes group for a project
        ' keynote, where clause is Nothing and clauseGUID goes as Nothing.
        Dim pd = CType(parentNode.Content, NodeData_SpecDetail)
        Dim clause = TryCast(pd.MkRawNodeData, NS_SpecData.Claus)
        Dim body = New With {.specGUID = SelectedSpecGUID, .clauseGUID = If(clause Is Nothing, Nothing, clause.clauseGUID), .keynoteNumber = number,
                             .keynoteText = text, .keynoteText2 = If(text2, ""), .isCustom = isCustom}
        Dim answer = SendKeynote(True, "/mk3/keynotes", body)
        If answer Is Nothing Then Return False

        Dim newNode As NodeData_SpecDetail
        If isCustom Then
            ' The answer's "data" becomes the raw object and is added to SpecDataRoot, so
            ' SaveSpecToCache keeps it.
            Dim ck = answer("data").ToObject(Of NS_SpecData.Keynotes_Custom)()
            SpecDataRoot.data.specData.keynotes_Custom.Add(ck)
            newNode = CustomNode(ck)
        Else
            Dim kn = answer("data").ToObject(Of NS_SpecData.Keynotes)()
            ' A non-custom add needs a clause as parent, since the keynote is appended to
            ' clause.keynotes.
            clause.keynotes.Add(kn)
            newNode = KeynoteNode(kn, pd.Number)
        End If
        newNode.UpToDate = False

        ' Inserting before the placeholder keeps it the last row.
        Dim placeholder = pd.SubNodes.FirstOrDefault(Function(n) IsPlaceholder(n))
        If placeholder Is Nothing Then
            pd.SubNodes.Add(newNode)
        Else
            pd.SubNodes.Insert(pd.SubNodes.IndexOf(placeholder), newNode)
        End If
        ' A project keynote sits at the section level, where no second line is written.
        AddKnRows(newNode, pd.Number, If(isCustom, 1, 3), False)
        ' Only the main row is flagged as added; the rows are appended at the end of
        ' kn_NextGenDoc, not next to their siblings.
        newNode.cl_kn_NextGenDoc.KeynoteAdded = True

        SaveSpecToCache()
        IsUpToDate = False
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Fills vm.MkNodeInfo_NZBC with the NZ Building Code documents shipped as NZBC.json.
    ''' </summary>
    Public Sub GenerateNZBCDataSource(vm As VM_Main)
        ' Reads the embedded NZBC.json resource; the result goes to the vm argument, which need
        ' not be this instance.
        Using reader As New IO.StreamReader(GetType(VM_Main).Assembly.GetManifestResourceStream("Masterkey2026Revit.NZBC.json"))
            vm.MkNodeInfo_NZBC = JsonConvert.DeserializeObject(Of ObservableCollection(Of NodeData_NZStandards))(reader.ReadToEnd())
        End Using
    End Sub

End Class
