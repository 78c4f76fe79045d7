''' <summary>
''' Pairs a display string with two extra string values, so an item can show Text while carrying Tag
''' and AltTag alongside; display and sorting both use Text only.
''' </summary>
Public Class ListBoxItem
    Implements IComparable(Of ListBoxItem)

    Private m_Tag As String
    Public Property Tag() As String
        Get
            Return m_Tag
        End Get
        Set(ByVal value As String)
            m_Tag = value
        End Set
    End Property


    Private m_Alt_Tag As String
    Public Property AltTag() As String
        Get
            Return m_Alt_Tag
        End Get
        Set(ByVal value As String)
            m_Alt_Tag = value
        End Set
    End Property


    Private m_Text As String
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property

    ''' <summary>
    ''' Omitted values start as empty strings rather than Nothing, so ToString and CompareTo get a
    ''' usable Text unless a setter later assigns Nothing.
    ''' </summary>
    Public Sub New()
        m_Alt_Tag = ""
        m_Tag = ""
        m_Text = ""
    End Sub

    Public Sub New(ByVal Txt As String)
        m_Alt_Tag = ""
        m_Tag = ""
        m_Text = Txt
    End Sub

    Public Sub New(ByVal Txt As String, ByVal Tg As String)
        m_Alt_Tag = ""
        m_Tag = Tg
        m_Text = Txt
    End Sub

    Public Sub New(ByVal Txt As String, ByVal Tg As String, ByVal Alt As String)
        m_Alt_Tag = Alt
        m_Tag = Tg
        m_Text = Txt
    End Sub

    Public Overrides Function ToString() As String
        Return m_Text
    End Function

    ''' <summary>
    ''' Uses the culture-sensitive String.CompareTo, so items sort by Text alone; a Nothing other
    ''' throws, and a Nothing other.Text compares as smaller.
    ''' </summary>
    Public Function CompareTo(ByVal other As ListBoxItem) As Integer Implements IComparable(Of ListBoxItem).CompareTo
        Return m_Text.CompareTo(other.Text)
    End Function
End Class
