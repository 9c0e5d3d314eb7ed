' Implements a bindable tree node for WPF: each node holds selection and checkable flags, display
' text, a title, a name, an image and a list of child nodes, and raises PropertyChanged when most
' of these change so bound views refresh. Recursive methods walk the subtree depth first from the
' node they are called on. They find a node by name, set selection or checkability on every
' descendant, rebuild display text from titles, and test whether anything is selected. Children is
' a live list that callers fill directly, and no parent link is kept.
Imports System
Imports System.IO
Imports System.ComponentModel

Public Class CTreeNode
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The list is created once and never replaced, so a binding to Children stays valid, but
    ''' adding or removing nodes raises no event.
    ''' </summary>
    Private ReadOnly _children As List(Of CTreeNode) = New List(Of CTreeNode)
    Private _name As String
    Private _isSelected As Boolean
    Private _isCheckable As Boolean = True
    Private _isSelectedItem As Boolean
    Private _text As String
    Private _image As System.Windows.Media.Imaging.BitmapImage
    Private _title As String
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Public Property IsSelected As Boolean

        <DebuggerStepThrough>
        Get
            Return _isSelected
        End Get

        <DebuggerStepThrough>
        Set(ByVal value As Boolean)

            Dim oldValue As Boolean = _isSelected
            _isSelected = value
            ' Raising only on a real change keeps recursive select passes from sending redundant
            ' notifications for nodes that already hold the value.
            If oldValue <> value Then
                Me.NotifyPropertyChanged("IsSelected")
            End If
        End Set
    End Property

    Public Property IsCheckable As Boolean

        Get
            Return _isCheckable
        End Get

        Set(ByVal value As Boolean)
            _isCheckable = value

            ' Unlike the other notifying setters, this one raises on every assignment, even when
            ' the value is unchanged.
            Me.NotifyPropertyChanged("IsCheckable")
        End Set
    End Property

    Public Property IsSelectedItem As Boolean
        <DebuggerStepThrough>
        Get
            Return _isSelectedItem
        End Get
        <DebuggerStepThrough>
        Set(ByVal value As Boolean)

            Dim oldValue As Boolean = _isSelectedItem
            _isSelectedItem = value
            If oldValue <> value Then

                Me.NotifyPropertyChanged("IsSelectedItem")
            End If
        End Set
    End Property

    Public Property Text As String
        <DebuggerStepThrough>
        Get
            Return _text
        End Get
        <DebuggerStepThrough>
        Set(value As String)
            Dim boolRaise As Boolean = False
            ' VB string "<>" treats Nothing and an empty string as equal, so switching between
            ' them raises no event.
            If _text <> value Then
                boolRaise = True
            End If
            _text = value
            If boolRaise = True Then
                Me.NotifyPropertyChanged("Text")

            End If
        End Set
    End Property


    Public Property Title As String
        <DebuggerStepThrough>
        Get
            Return _title
        End Get
        <DebuggerStepThrough>
        Set(value As String)
            Dim boolRaise As Boolean = _title <> value
            _title = value
            If boolRaise Then
                Me.NotifyPropertyChanged("Title")
            End If
        End Set
    End Property

    Public Property Name As String
        <DebuggerStepThrough>
        Get
            Return _name
        End Get
        <DebuggerStepThrough>
        Set(value As String)

            ' Name and Image raise no PropertyChanged, so views bound to them do not refresh when
            ' they change.
            _name = value
        End Set
    End Property

    Public Property Image As System.Windows.Media.Imaging.BitmapImage

        <DebuggerStepThrough>
        Get
            Return _image
        End Get
        <DebuggerStepThrough>
        Set(value As System.Windows.Media.Imaging.BitmapImage)

            _image = value
        End Set
    End Property


    Public ReadOnly Property Children As List(Of CTreeNode)

        <DebuggerStepThrough>
        Get
            Return _children
        End Get
    End Property

    Private Sub NotifyPropertyChanged(ByVal FieldName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(FieldName))
    End Sub

    <DebuggerStepThrough()>
    Public Function GetTreeNodeByName(ByVal name As String) As CTreeNode
        ' Matching ignores case through ToUpper and runs depth first, so the first match in child
        ' order wins. A node whose Name is Nothing returns Nothing without searching its children,
        ' which hides its whole subtree.
        Dim treeNode As CTreeNode = Nothing

        If name Is Nothing Then
            Return treeNode
        End If

        If Me.Name Is Nothing Then
            Return treeNode
        End If

        If _name.ToUpper() = name.ToUpper() Then
            treeNode = Me
        Else
            For Each child In Children
                treeNode = child.GetTreeNodeByName(name)
                If treeNode IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        Return treeNode
    End Function

    Public Sub UpdateText(ByVal strPrefix As String)
        For Each item As CTreeNode In Children
            Dim strText As String = item.Title
            ' The title splits at its first comma. For example, prefix "lib/" and Title
            ' "Frame,a.ipt" give Text "Frame (file: lib/a.ipt)".
            Dim index As Integer = strText.IndexOf(",")
            ' A comma at position 0 fails this test, so the title is copied unchanged. A child
            ' whose Title is Nothing throws at IndexOf.
            If index > 0 Then
                Dim strFile As String = strPrefix + strText.Substring(index + 1)
                item.Text = strText.Substring(0, index) + " (file: " + strFile.Trim + ")"
            Else
                item.Text = strText
            End If
            ' Only descendants are rewritten, and the node the call starts from keeps its own
            ' Text.
            item.UpdateText(strPrefix)
        Next
    End Sub

    Public Sub SelectAll(ByVal flag As Boolean)

        Me.IsSelected = flag

        For Each child In Children
            child.SelectAll(flag)
        Next
    End Sub

    Public Sub SelectAllButTubes(ByVal flag As Boolean)
        'had to add this specifically to account for the threads not being selectable and throwing errors
        'basicly cut holes, feat. hole

        Me.IsSelected = flag

        ' The comparison is exact and case-sensitive. When flag is True, a matching node is set
        ' and then cleared, which raises two change events.
        If _text = "Create tube holes" Then
            Me.IsSelected = False

        End If
        ' A bundle node whose text names bundle.iam or bundle.ipt stays unselected, whatever
        ' the flag. A node with no text is not a bundle.
        If _text IsNot Nothing AndAlso (_text.Contains("Bundle") And (_text.Contains("bundle.iam") Or _text.Contains("bundle.ipt"))) Then
            Me.IsSelected = False
        End If

        ' The exclusions apply per node, so the children of an excluded node still receive the
        ' flag.
        For Each child In Children
            child.SelectAllButTubes(flag)
        Next
    End Sub

    Public Function IsExistedSelected() As Boolean
        Dim ret As Boolean = False
        ' The search stops at the first selected node found depth first, and the method returns
        ' False only when the whole subtree is unselected.
        If _isSelected = True Then
            ret = True
            Return ret
        End If

        For Each child In Children
            ret = child.IsExistedSelected()
            If ret = True Then
                Exit For
            End If
        Next

        Return ret
    End Function

    Public Sub Toggle_AllCheckable(ByVal flag As Boolean)
        ' Because IsCheckable always notifies, every node in the subtree raises an event, whether
        ' or not its value changes.
        Me.IsCheckable = flag

        For Each child In Children
            child.Toggle_AllCheckable(flag)
        Next
    End Sub

End Class
