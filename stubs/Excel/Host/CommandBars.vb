' Stand-in for Office's command bars: a tree of bars, popups and buttons. The add-in sees each
' node through a RealProxy built for its own embedded Office interface; the host form shows the
' tree as a menu and raises Click on the add-in's handlers.
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

Namespace ExcelStandIn

    Public Class BarNode

        Public Const msoControlButton As Integer = 1
        Public Const msoControlPopup As Integer = 10

        ''' <summary>
        ''' Raised on the root for any change in the tree.
        ''' </summary>
        Public Event Changed()

        Private m_Parent As BarNode
        Private m_Children As New List(Of BarNode)
        Private m_Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private m_nType As Integer
        Private m_Click As [Delegate]

        Private Sub New(ByVal parent As BarNode, ByVal nType As Integer, ByVal strCaption As String)
            m_Parent = parent
            m_nType = nType
            m_Props("Caption") = strCaption
            m_Props("Tag") = ""
            m_Props("Enabled") = True
            m_Props("BeginGroup") = False
        End Sub

        ''' <summary>
        ''' The bars' collection, holding the worksheet menu bar with Excel's top-level menus.
        ''' </summary>
        Public Shared Function NewCommandBars() As BarNode
            Dim root As New BarNode(Nothing, 0, "CommandBars")
            Dim bar As New BarNode(root, 0, "Worksheet Menu Bar")
            root.m_Children.Add(bar)
            For Each strMenu As String In {"&File", "&Edit", "&View", "&Insert", "F&ormat", "&Tools", "&Data", "&Window", "&Help"}
                bar.m_Children.Add(New BarNode(bar, msoControlPopup, strMenu))
            Next
            Return root
        End Function

        Public ReadOnly Property ControlType As Integer
            Get
                Return m_nType
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return CStr(m_Props("Caption"))
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean
            Get
                Return CBool(m_Props("Enabled"))
            End Get
        End Property

        Public ReadOnly Property BeginGroup As Boolean
            Get
                Return CBool(m_Props("BeginGroup"))
            End Get
        End Property

        Public ReadOnly Property Controls As IList(Of BarNode)
            Get
                Return m_Children.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' A child by its caption, or by its 1-based position; Nothing when none matches.
        ''' </summary>
        Public Function Item(ByVal Index As Object) As BarNode
            If TypeOf Index Is String Then
                For Each n As BarNode In m_Children
                    If String.Equals(n.Caption, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return n
                Next
                Return Nothing
            End If
            Dim i As Integer = CInt(Index)
            Return If(i >= 1 And i <= m_Children.Count, m_Children(i - 1), Nothing)
        End Function

        ''' <summary>
        ''' Calls the add-in's Click handlers with this control as their CommandBarButton.
        ''' </summary>
        Public Sub Click()
            If m_Click Is Nothing Then Return
            For Each d As [Delegate] In m_Click.GetInvocationList()
                Dim t As Type = d.GetType().GetMethod("Invoke").GetParameters()(0).ParameterType
                Try
                    d.DynamicInvoke(Proxy(t), False)
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
            Next
        End Sub

        Friend Function Proxy(ByVal t As Type) As Object
            Return New BarProxy(Me, t).GetTransparentProxy()
        End Function

        ''' <summary>
        ''' Carries out one call the add-in made through an Office interface on this node.
        ''' </summary>
        Friend Function Dispatch(ByVal method As MethodInfo, ByVal args() As Object) As Object
            Select Case method.Name
                Case "get_Item"
                    ' Excel raises an error for a control it does not hold.
                    Dim node As BarNode = Item(args(0))
                    If node Is Nothing Then Throw New ArgumentException("Invalid index")
                    Return node
                Case "get_Controls"
                    Return Me
                Case "Add"
                    Dim n As New BarNode(Me, If(IsGiven(args(0)), CInt(args(0)), msoControlButton), "")
                    Dim nBefore As Integer = If(IsGiven(args(3)), CInt(args(3)), m_Children.Count + 1)
                    m_Children.Insert(Math.Max(0, Math.Min(nBefore - 1, m_Children.Count)), n)
                    OnChanged()
                    Return n
                Case "FindControl"
                    Return Root.Find(args(0), args(2))
                Case "Delete"
                    m_Parent.m_Children.Remove(Me)
                    m_Parent.OnChanged()
                    Return Nothing
                Case "add_Click"
                    m_Click = [Delegate].Combine(m_Click, CType(args(0), [Delegate]))
                    Return Nothing
                Case "remove_Click"
                    m_Click = [Delegate].Remove(m_Click, CType(args(0), [Delegate]))
                    Return Nothing
            End Select
            If method.Name.StartsWith("get_") Then
                Dim v As Object = Nothing
                m_Props.TryGetValue(method.Name.Substring(4), v)
                Return v
            ElseIf method.Name.StartsWith("set_") Then
                m_Props(method.Name.Substring(4)) = args(args.Length - 1)
                OnChanged()
                Return Nothing
            End If
            Throw New NotSupportedException(method.Name)
        End Function

        Private Function Find(ByVal Type As Object, ByVal Tag As Object) As BarNode
            For Each n As BarNode In m_Children
                If (Not IsGiven(Type) OrElse n.m_nType = CInt(Type)) AndAlso (Not IsGiven(Tag) OrElse CStr(n.m_Props("Tag")) = CStr(Tag)) AndAlso n.m_Parent IsNot Root Then Return n
                Dim found As BarNode = n.Find(Type, Tag)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private ReadOnly Property Root As BarNode
            Get
                Return If(m_Parent Is Nothing, Me, m_Parent.Root)
            End Get
        End Property

        Private Sub OnChanged()
            If m_Parent Is Nothing Then
                RaiseEvent Changed()
            Else
                Root.OnChanged()
            End If
        End Sub

        Private Shared Function IsGiven(ByVal o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function

    End Class

    ''' <summary>
    ''' Passes the add-in's calls on its Office interfaces to a BarNode; the node's answers that are
    ''' nodes go back as proxies of the declared return type, which cast to any other Office
    ''' interface.
    ''' </summary>
    Friend Class BarProxy
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private m_Node As BarNode

        Public Sub New(ByVal node As BarNode, ByVal t As Type)
            MyBase.New(t)
            m_Node = node
        End Sub

        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim mcm As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Dim method As MethodInfo = CType(mcm.MethodBase, MethodInfo)
            Try
                Dim ret As Object
                If method.DeclaringType Is GetType(Object) Then
                    ret = method.Invoke(m_Node, mcm.Args)
                Else
                    ret = m_Node.Dispatch(method, mcm.Args)
                End If
                If TypeOf ret Is BarNode Then ret = CType(ret, BarNode).Proxy(method.ReturnType)
                Return New ReturnMessage(ret, Nothing, 0, mcm.LogicalCallContext, mcm)
            Catch ex As Exception
                Return New ReturnMessage(ex, mcm)
            End Try
        End Function

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

        Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return fromType.IsInterface AndAlso fromType.Namespace = "Microsoft.Office.Core"
        End Function

    End Class

End Namespace
