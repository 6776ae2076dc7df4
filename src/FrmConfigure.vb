''' <summary>
''' Edits a set of module-level settings (a hostname, three flags, event-log filters and the filter
''' logic) and passes them back for writing. On load, ReadValues runs first, and then SetValues
''' copies the module variables into the controls. SetValues also builds TreeView2 with five fixed
''' category nodes, each holding one child node per filter value. A context menu on the tree adds a
''' value under a category or deletes a value node, and the clicked node is carried from the popup
''' to the click handler through rClickedNode. On closing or on Button1, RetrieveValues flattens the
''' tree back into EventFilters and the other variables, and then WriteValues is called.
''' </summary>
Public Class FrmConfigure
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Node under the cursor when the context menu last opened, which the menu item's Click handler
    ''' then acts on.
    ''' </summary>
    Private rClickedNode As System.Windows.Forms.TreeNode
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#End Region


    ''' <summary>
    ''' SetValues displays the module variables, so ReadValues has to run before it. Any exception
    ''' is logged and the form still opens.
    ''' </summary>
    Private Sub FrmConfigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ReadValues()
            SetValues()
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub FrmConfigure_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        'REQUEST CONFIRMATION
        Dim answer As Integer
        answer = MsgBox("Do you want to save parameters ?", MsgBoxStyle.YesNoCancel, "Healthmonitor")
        ' Only Yes saves. No lets the form close, and Cancel keeps it open.
        Select Case answer
            Case Is = MsgBoxResult.Yes
                ' WriteValues runs only when RetrieveValues returns True. On False nothing is
                ' written, yet the form still closes.
                If RetrieveValues() = True Then
                    WriteValues()
                End If
            Case Is = MsgBoxResult.Cancel
                e.Cancel = True
        End Select

    End Sub

#Region " CONTEXT MENU "
    Friend WithEvents cntMenuEvent As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuItem1 As System.Windows.Forms.MenuItem

    'It is the context menu for the node selected by the user
    Private Sub cntMenuEvent_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cntMenuEvent.Popup

        Try
            'It searchs for the node selected by the user            
            rClickedNode = TreeView2.GetNodeAt(TreeView2.PointToClient(Cursor.Position))

            ' A fresh item is created on every popup. Assigning it to the WithEvents field rebinds
            ' the Handles mnuItem1.Click handler to it, and clearing the menu leaves this as the
            ' only item.
            mnuItem1 = New MenuItem
            cntMenuEvent.MenuItems.Clear()

            ' Category nodes are recognised only by their text and get "Add Filter". Any other
            ' node is a value node and gets "Delete Filter". With no node under the cursor,
            ' rClickedNode is Nothing, .Text throws, and the empty Catch leaves the menu with no
            ' items.
            Select Case rClickedNode.Text()
                Case "Event ID" : mnuItem1.Text = "Add Filter"
                Case "Event Source" : mnuItem1.Text = "Add Filter"
                Case "Event Category" : mnuItem1.Text = "Add Filter"
                Case "Event Type" : mnuItem1.Text = "Add Filter"
                Case "Event Message" : mnuItem1.Text = "Add Filter"
                Case Else
                    mnuItem1.Text = "Delete Filter"
            End Select

            'It add menu items
            cntMenuEvent.MenuItems.AddRange(New MenuItem() {mnuItem1})

        Catch ex As Exception
        End Try

    End Sub

    Public Sub cntMenuItemsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuItem1.Click

        Dim value As String
        Dim newfilter As TreeNode
        Dim msgText As String

        ' The item's text, as set in the popup, decides which action runs.
        Select Case CType(sender, MenuItem).Text
            'Add new filter
            Case Is = "Add Filter"
                'A dialog box appears to read values.
                value = InputBox("Insert the value for the new filter on " & rClickedNode.Text, "New Filter")
                newfilter = New TreeNode(value)

                ' Rejects an empty value, which is also what InputBox returns on Cancel, and any
                ' category name. A value node named like a category would otherwise be offered
                ' "Add Filter" by the popup's text check. Duplicate values are not rejected.
                Select Case value
                    Case Is = ""
                        MsgBox("The value is incorrect !", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Healthmonitor")
                    Case Is = "Event ID"
                        MsgBox("The value is incorrect !", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Healthmonitor")
                    Case Is = "Event Source"
                        MsgBox("The value is incorrect !", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Healthmonitor")
                    Case Is = "Event Category"
                        MsgBox("The value is incorrect !", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Healthmonitor")
                    Case Is = "Event Type"
                        MsgBox("The value is incorrect !", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Healthmonitor")
                    Case Is = "Event Message"
                        MsgBox("The value is incorrect !", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Healthmonitor")
                    Case Else
                        rClickedNode.Nodes.Add(newfilter)
                End Select

                'Delete filter
            Case Is = "Delete Filter"
                ' Only value nodes get this item, so Parent is their category node.
                msgText = "Are you sure you want to delete: " & rClickedNode.Parent.Text & ": " & rClickedNode.Text & " ?"
                If MsgBox(msgText, MsgBoxStyle.YesNo, "Delete Filter") = MsgBoxResult.Yes Then
                    rClickedNode.Remove()
                End If

        End Select

    End Sub

#End Region


    'It sets values from the TreeView2 and other GUI fields to the module variables
    Private Function RetrieveValues() As Boolean
        Dim n1, n2 As TreeNode
        Dim i As Integer
        Try
            Hostname = TextBox1.Text
            CheckEnabled = CheckBox1.Checked
            LoggingEnabled = CheckBox2.Checked
            ManualRecovery = CheckBox3.Checked

            'EVENT LOG MODULE        
            'It retrieves module values from TreeView2
            i = 0
            ' Discards the previous filters. Row 0 holds the value and row 1 the type code. ReDim
            ' Preserve may only resize the last dimension, so the filter index is the second one.
            ' For example, value "1001" under Event ID and "Disk" under Event Source give
            ' (0,0)="1001", (1,0)="ID", (0,1)="Disk", (1,1)="SO", and i=2. With no filters the
            ' array stays 3x3 and the count is 0.
            ReDim EventFilters(2, 2)
            For Each n1 In TreeView2.Nodes
                For Each n2 In n1.Nodes
                    'It allows to get every value
                    ReDim Preserve EventFilters(2, i)
                    'It sets the type of filter
                    Select Case n1.Text
                        Case Is = "Event ID" : EventFilters(1, i) = "ID"
                        Case Is = "Event Source" : EventFilters(1, i) = "SO"
                        Case Is = "Event Category" : EventFilters(1, i) = "CA"
                        Case Is = "Event Type" : EventFilters(1, i) = "TY"
                        Case Is = "Event Message" : EventFilters(1, i) = "ME"
                    End Select
                    'It allows to set the filter value
                    EventFilters(0, i) = n2.Text
                    'It increments the counter
                    i = i + 1
                Next
            Next

            'It sets filter logic
            If RadioButton47.Checked = True Then
                ' RadioButton47 checked means exclusion, and every other state is stored as
                ' inclusion.
                EventFilterLogic = "Exclusion"
            Else
                EventFilterLogic = "Inclusion"
            End If

            'It keeps the number of filters      
            EventFiltersNumber = i
            ' Any exception leaves the variables partly updated and returns False.
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    'It shows the module values in the GUI fields
    Private Sub SetValues()

        Try
            CheckBox1.Checked = CheckEnabled
            CheckBox2.Checked = LoggingEnabled
            CheckBox3.Checked = ManualRecovery
            TextBox1.Text = Hostname

            ' Assigning the WithEvents field attaches the Popup handler to the new menu.
            cntMenuEvent = New ContextMenu
            TreeView2.ContextMenu = cntMenuEvent

            ' Clearing first keeps a repeated call from duplicating the categories.
            TreeView2.Nodes.Clear()
            Dim nIDFILTER As New TreeNode("Event ID")
            TreeView2.Nodes.Add(nIDFILTER)
            Dim nSOFILTER As New TreeNode("Event Source")
            TreeView2.Nodes.Add(nSOFILTER)
            Dim nCAFILTER As New TreeNode("Event Category")
            TreeView2.Nodes.Add(nCAFILTER)
            Dim nTYFILTER As New TreeNode("Event Type")
            TreeView2.Nodes.Add(nTYFILTER)
            Dim nMEFILTER As New TreeNode("Event Message")
            TreeView2.Nodes.Add(nMEFILTER)

            'It reads all the stored filters into the TreeView2     
            Dim i As Integer
            Dim n As TreeNode
            ' Only the first EventFiltersNumber columns are read. The loop walks from the last to
            ' the first, and Nodes.Add appends, so values within a category appear in reverse
            ' array order. For example, ID filters at indexes 0 and 2 show as 2 then 0, and the
            ' next save stores them in that order.
            i = EventFiltersNumber
            Do While i > 0
                i = i - 1
                n = New TreeNode(EventFilters(0, i))
                'It allows to search for the type of each filter
                Select Case EventFilters(1, i)
                    Case Is = "ID" : nIDFILTER.Nodes.Add(n)
                    Case Is = "SO" : nSOFILTER.Nodes.Add(n)
                    Case Is = "CA" : nCAFILTER.Nodes.Add(n)
                    Case Is = "TY" : nTYFILTER.Nodes.Add(n)
                    Case Is = "ME" : nMEFILTER.Nodes.Add(n)
                End Select
            Loop

            ' Any value other than "Exclusion" selects RadioButton46.
            If EventFilterLogic = "Exclusion" Then
                RadioButton47.Checked = True
            Else
                RadioButton46.Checked = True
            End If

        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' RetrieveValues' result is ignored here, so WriteValues runs even if it failed. Me.Close
    ''' raises the Closing handler, which asks about saving again.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        RetrieveValues()
        WriteValues()
        Me.Close()
    End Sub


End Class
