' Replacement for VBLibrary, the control's run-time library, which can't be had here: only the
' members that CRTPES calls, written on Windows Forms.
Namespace VBLibrary

    Public Interface IVB6Component
    End Interface

    <AttributeUsage(AttributeTargets.Class)> _
    Public Class VB6ObjectAttribute
        Inherits Attribute

        Public ReadOnly ProgId As String

        Public Sub New(ByVal progId As String)
            Me.ProgId = progId
        End Sub
    End Class

    Namespace VBRUN
        Public Enum ComboBoxConstants
            vbComboDropdownList = 2
        End Enum
    End Namespace

    ''' <summary>
    ''' A UserControl whose UserControl_Initialize_VB6 runs once the designer's controls exist
    ''' and whose UserControl_Terminate_VB6 runs when it is disposed.
    ''' </summary>
    Public Class VB6UserControl
        Inherits UserControl
        Implements IVB6Component, ISupportInitialize

        Private mInitializing As Boolean

        Protected Property ObjectIsInitializing() As Boolean
            Get
                ObjectIsInitializing = mInitializing
            End Get
            Set(ByVal value As Boolean)
                Dim wasInitializing As Boolean = mInitializing
                mInitializing = value
                If wasInitializing And Not value Then UserControl_Initialize_VB6()
            End Set
        End Property

        ''' <summary>The width in twips, 15 to the pixel.</summary>
        Public Property WidthTwips() As Single
            Get
                WidthTwips = Width * 15
            End Get
            Set(ByVal value As Single)
                Width = CInt(value / 15)
            End Set
        End Property

        Protected Overridable Sub InitializeComponents()
        End Sub

        Protected Overridable Sub UserControl_Initialize_VB6()
        End Sub

        Protected Overridable Sub UserControl_Terminate_VB6()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then UserControl_Terminate_VB6()
            MyBase.Dispose(disposing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A ComboBox with the list members of a VB6 combo. Click is raised whenever the selection
    ''' moves to a line, by the user or by code, and not when it is cleared.
    ''' </summary>
    Public Class VB6ComboBox
        Inherits ComboBox

        Public Shadows Event Click As EventHandler

        Public WriteOnly Property Style() As VBRUN.ComboBoxConstants
            Set(ByVal value As VBRUN.ComboBoxConstants)
                If value = VBRUN.ComboBoxConstants.vbComboDropdownList Then DropDownStyle = ComboBoxStyle.DropDownList
            End Set
        End Property

        Public Property ListIndex() As Integer
            Get
                ListIndex = SelectedIndex
            End Get
            Set(ByVal value As Integer)
                SelectedIndex = value
            End Set
        End Property

        Public ReadOnly Property ListCount() As Integer
            Get
                ListCount = Items.Count
            End Get
        End Property

        Public ReadOnly Property List(ByVal index As Integer) As String
            Get
                List = CStr(Items(index))
            End Get
        End Property

        ''' <summary>Index -1 appends the line.</summary>
        Public Sub AddItem(ByVal item As String, ByVal index As Integer)
            If index = -1 Then
                Items.Add(item)
            Else
                Items.Insert(index, item)
            End If
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

        ' Left, Top and Width are in twips at run time and in pixels in design mode.
        Public Shadows WriteOnly Property Left() As Single
            Set(ByVal value As Single)
                MyBase.Left = ToPixels(value)
            End Set
        End Property

        Public Shadows WriteOnly Property Top() As Single
            Set(ByVal value As Single)
                MyBase.Top = ToPixels(value)
            End Set
        End Property

        Public Shadows WriteOnly Property Width() As Single
            Set(ByVal value As Single)
                MyBase.Width = ToPixels(value)
            End Set
        End Property

        Private Function ToPixels(ByVal value As Single) As Integer
            If DesignMode Then
                ToPixels = CInt(value)
            Else
                ToPixels = CInt(value / 15)
            End If
        End Function

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If SelectedIndex >= 0 Then RaiseEvent Click(Me, e)
        End Sub
    End Class

    Public Class VB6VariantMethods
        Public Shared Function IsNull6(ByVal value As Object) As Boolean
            IsNull6 = TypeOf value Is DBNull
        End Function
    End Class

    Public Class VB6Utils
        ''' <summary>
        ''' Raises the sender's event of that name with those arguments, through the sender's
        ''' nested dispatcher for it (eventName &amp; "EventDispatcher") where there is one.
        ''' </summary>
        Public Shared Sub DispatchEvent(ByVal sender As Object, ByVal eventName As String, ByVal args As Object())
            Dim owner As Type = sender.GetType().GetEvent(eventName).DeclaringType
            ' Visual Basic keeps an event's handlers in the field named after it plus "Event".
            Dim handler As [Delegate] = CType(owner.GetField(eventName & "Event", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(sender), [Delegate])
            If handler Is Nothing Then Exit Sub
            Dim dispatcherType As Type = owner.GetNestedType(eventName & "EventDispatcher")
            If dispatcherType Is Nothing Then
                handler.DynamicInvoke(args)
            Else
                Dim dispatcher As Events.VB6EventDispatcherBase = CType(Activator.CreateInstance(dispatcherType), Events.VB6EventDispatcherBase)
                dispatcher.Handler = handler
                dispatcher.Interceptor.DispatchEvent(args)
            End If
        End Sub
    End Class

    Namespace Events

        Public Delegate Sub VB6BooleanEventHandler(ByVal value As Boolean)

        Public Class VB6BooleanEventDispatcher
            Public Shared Sub Raise(ByVal sender As IVB6Component, ByVal eventName As String, ByVal value As Boolean)
                VB6Utils.DispatchEvent(sender, eventName, New Object() {value})
            End Sub
        End Class

        ''' <summary>
        ''' Unpacks an event's arguments for its handler; Handler is the event's delegate.
        ''' </summary>
        Public MustInherit Class VB6EventDispatcherBase
            Public Handler As [Delegate]

            Public MustOverride Sub Dispatch(ByVal handler_ As [Delegate], ByVal index_ As Short, ByVal ParamArray args_() As Object)

            Protected Friend ReadOnly Property Interceptor() As VB6EventDispatcherBase
                Get
                    Interceptor = Me
                End Get
            End Property

            ''' <summary>Index -1: a single control.</summary>
            Public Sub DispatchEvent(ByVal args As Object())
                Dispatch(Handler, -1, args)
            End Sub
        End Class

    End Namespace

End Namespace
