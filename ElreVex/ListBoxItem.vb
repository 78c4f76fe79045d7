''' <summary>
''' Holds one list entry: a display text plus two free string tags carried alongside it. ToString
''' returns the text, so a list control shows it, and CompareTo orders entries by that text alone.
''' The constructors fill any field not passed in with an empty string.
''' </summary>
Public Class ListBoxItem
    Implements IComparable(Of ListBoxItem)
    Private m_Tag As String
    Private m_Alt_Tag As String
    Private m_Text As String

    Property Tag() As String
        Get
            Return m_Tag
        End Get
        Set(value As String)
            m_Tag = value
        End Set
    End Property

    Property AltTag() As String
        Get
            Return m_Alt_Tag
        End Get
        Set(value As String)
            m_Alt_Tag = value
        End Set
    End Property


    Property Text() As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property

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
    ''' Uses String.CompareTo on the two texts, which is culture-sensitive; the tags play no part,
    ''' so entries with equal text compare as 0 whatever their tags hold.
    ''' </summary>
    Public Function CompareTo(ByVal other As ListBoxItem) As Integer Implements IComparable(Of ListBoxItem).CompareTo
        Return Me.m_Text.CompareTo(other.Text)
    End Function

End Class
