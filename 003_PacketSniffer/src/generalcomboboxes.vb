''' <summary>
''' Two linked drop-down lists: one shows GenericNetwork objects, and the other shows the nodes of
''' the network picked in the first. NetworkComboBox rebuilds its list whenever the Shared
''' GenericNetwork.eL3_network_change event fires, and it raises network_changed on each selection
''' change. A NodeComboBox attached through NetworkCombobox listens to that event and copies the
''' chosen network into its Network property, which refills the node list; it also refills on the
''' Shared eL3_nodelistchange event. Both rebuilds keep the old selection if it is still listed,
''' clear it if it vanished, and take the first item only when nothing was selected. Each box
''' subscribes to its Shared event in New and unsubscribes in Dispose.
''' </summary>
Public Class NodeComboBox : Inherits ComboBox

    Private i_network As GenericNetwork
    Private i_networkcombobox As NetworkComboBox

    Public Event node_changed(ByVal node As GenericNode)

    Public Property Network() As GenericNetwork
        Get
            Return i_network
        End Get
        Set(ByVal value As GenericNetwork)
            If value Is i_network Then Exit Property ' Without these two lines the networkcombo will raise a StackOverflow giving an infinite loop
            i_network = value
            ' Clearing first means update_nodes finds no previous node and selects the new
            ' network's first node. The clear itself may raise node_changed with Nothing.
            Me.SelectedItem = Nothing
            update_nodes(value)
        End Set
    End Property

    Public Property NetworkCombobox() As NetworkComboBox
        Get
            Return i_networkcombobox
        End Get
        Set(ByVal value As NetworkComboBox)
            If value IsNot i_networkcombobox Then
                If i_networkcombobox IsNot Nothing Then
                    ' Unhook the old box so that its selection changes stop driving this one.
                    RemoveHandler i_networkcombobox.network_changed, AddressOf update_network
                End If
                i_networkcombobox = value
                If value IsNot Nothing Then
                    ' Adopt the network already chosen in the new box; if none is selected,
                    ' Network keeps its current value.
                    If value.SelectedItem IsNot Nothing Then Network = CType(value.SelectedItem(), GenericNetwork)
                    AddHandler value.network_changed, AddressOf update_network
                End If
            End If
        End Set
    End Property

    Public Sub update_network(ByVal node As GenericNetwork)
        ' Reads the network box's current selection rather than the argument; NetworkComboBox
        ' raises its event with that same SelectedItem.
        Network = CType(i_networkcombobox.SelectedItem(), GenericNetwork)
    End Sub

    Public Sub update_nodes(ByVal net As GenericNetwork)
        ' Captured before Items.Clear, which drops the selection.
        Dim selectedNode As GenericNode = CType(SelectedItem, GenericNode)

        ' The node-list event is shared by all networks, so only a change to this box's network
        ' empties and refills it.
        If Not Me.Network Is net Then Exit Sub
        Me.Items.Clear()


        ' After the clear, a Nothing network leaves the box empty.
        If Network Is Nothing Then Exit Sub

        ' Items appear in the enumeration order of the nodes dictionary.
        For Each node As KeyValuePair(Of Integer, GenericNode) In Me.Network.nodes
            Me.Items.Add(node.Value)
        Next

        ' With nothing selected before, the first node is chosen; an empty list ends with no
        ' selection.
        If selectedNode Is Nothing Then
            If Me.Items.Count > 0 Then
                selectedNode = CType(Items(0), GenericNode)
            Else
                Exit Sub
            End If
        End If


        ' The earlier node is kept only if it is still listed after the refill; otherwise the
        ' selection is cleared.
        If Items.Contains(selectedNode) Then
            SelectedItem = selectedNode
        Else
            SelectedItem = Nothing
        End If
    End Sub

    Private Sub NodeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
        ' Fires on every index change, including a change to no selection, so handlers can receive
        ' Nothing.
        RaiseEvent node_changed(CType(Me.SelectedItem, GenericNode))
    End Sub

    Public Sub New()
        MyBase.New()

        ' The handler goes on a Shared event, which holds a reference to this box until Dispose
        ' removes it.
        AddHandler GenericNetwork.eL3_nodelistchange, AddressOf update_nodes

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler GenericNetwork.eL3_nodelistchange, AddressOf update_nodes
        MyBase.Dispose(disposing)
    End Sub

End Class
Public Class NetworkComboBox : Inherits ComboBox
    Public Event network_changed(ByVal net As GenericNetwork)

    Private Sub NetworkComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged

        ' Raises Nothing when the selection is cleared, for example by Items.Clear in
        ' Networkchange.
        RaiseEvent network_changed(CType(Me.SelectedItem, GenericNetwork))
    End Sub

    Private Sub Networkchange(ByVal network As GenericNetwork)
        ' The argument is ignored; the whole list is rebuilt from
        ' GenericNetwork.Networks.Components with no filtering.
        Dim selectedNet As GenericNetwork = CType(SelectedItem(), GenericNetwork)

        Me.Items.Clear()

        For Each net As GenericNetwork In GenericNetwork.Networks.Components
            Me.Items.Add(net)
        Next


        If selectedNet Is Nothing Then
            If Me.Items.Count > 0 Then
                selectedNet = CType(Items(0), GenericNetwork)
            Else
                Exit Sub
            End If
        End If
        ' Same rule as in NodeComboBox: keep a still-listed selection, otherwise select nothing.
        If Items.Contains(selectedNet) Then
            SelectedItem = selectedNet
        Else
            SelectedItem = Nothing
        End If
    End Sub

    Private Sub NetworkComboBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        ' Draw the background color depending on the state.
        Dim v As GenericNetwork
        ' An index of -1 comes with an empty box, so nothing is drawn.
        If e.Index = -1 Then Exit Sub

        v = CType(Items(e.Index), GenericNetwork)
        e.DrawBackground()
        e.DrawFocusRectangle()


        Using brush As New SolidBrush(e.ForeColor)
            ' The text is the network's ToString, drawn in the item's bounds in the foreground
            ' colour for its state.
            e.Graphics.DrawString(v.ToString, e.Font, brush, e.Bounds)
        End Using




    End Sub

    Public Sub New()
        MyBase.New()

        ' OwnerDrawFixed hands all item drawing to the DrawItem handler, and DropDownList allows
        ' choosing only from the list.
        Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        Me.DropDownStyle = ComboBoxStyle.DropDownList

        AddHandler GenericNetwork.eL3_network_change, AddressOf Networkchange

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler GenericNetwork.eL3_network_change, AddressOf Networkchange
        MyBase.Dispose(disposing)
    End Sub



End Class
