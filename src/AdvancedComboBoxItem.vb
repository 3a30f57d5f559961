''' <summary>
''' Data holder for one list entry. The control reads Text, Enabled and ImageIndex when painting,
''' selecting and searching.
''' </summary>
Public Class AdvancedComboBoxItem
    Sub New()
    End Sub
    Sub New(ByVal oText As String)
        mText = oText
    End Sub
    Private mText As String = ""
    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal Value As String)
            mText = Value
        End Set
    End Property

    ''' <summary>
    ''' Free slot for caller data; the control never reads it.
    ''' </summary>
    Private mTag As Object = Nothing

    Public Property Tag() As Object
        Get
            Return mTag
        End Get
        Set(ByVal Value As Object)
            mTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Items start enabled. False greys the entry, and the control then refuses to select it.
    ''' </summary>
    Private mEnabled As Boolean = True
    Public Property Enabled() As Boolean
        Get
            Return mEnabled
        End Get
        Set(ByVal Value As Boolean)
            mEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Index into the control's ImageList; the default -1 draws text only.
    ''' </summary>
    Private mImageIndex As Integer = -1
    Public Property ImageIndex() As Integer
        Get
            Return mImageIndex
        End Get
        Set(ByVal Value As Integer)
            mImageIndex = Value
        End Set
    End Property
End Class
