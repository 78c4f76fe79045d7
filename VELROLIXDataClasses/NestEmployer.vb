''' <summary>
''' One NEST pension employer as the NESTEmployers table holds it. NESTUserID and NESTPassword hold the
''' text as stored, which the callers encrypt and decrypt themselves.
''' </summary>
Public Class NestEmployer

    Public NESTEmployerID As Long
    Public NESTEmployerReferenceNumber, OrganizationName, EmployerStatus, NESTUserID, NESTPassword As String
    Public PAYEOffNo, PAYEOffRef As String

    Private o_NESTEmployerReferenceNumber, o_OrganizationName, o_EmployerStatus, o_NESTUserID As String
    Private o_NESTPassword, o_PAYEOffNo, o_PAYEOffRef As String

    Public ReadOnly Property Touched_NESTEmployerReferenceNumber As Boolean
        Get
            Return Not (o_NESTEmployerReferenceNumber = NESTEmployerReferenceNumber)
        End Get
    End Property
    Public ReadOnly Property Touched_OrganizationName As Boolean
        Get
            Return Not (o_OrganizationName = OrganizationName)
        End Get
    End Property
    Public ReadOnly Property Touched_EmployerStatus As Boolean
        Get
            Return Not (o_EmployerStatus = EmployerStatus)
        End Get
    End Property
    Public ReadOnly Property Touched_NESTUserID As Boolean
        Get
            Return Not (o_NESTUserID = NESTUserID)
        End Get
    End Property
    Public ReadOnly Property Touched_NESTPassword As Boolean
        Get
            Return Not (o_NESTPassword = NESTPassword)
        End Get
    End Property
    Public ReadOnly Property Touched_PAYEOffNo As Boolean
        Get
            Return Not (o_PAYEOffNo = PAYEOffNo)
        End Get
    End Property
    Public ReadOnly Property Touched_PAYEOffRef As Boolean
        Get
            Return Not (o_PAYEOffRef = PAYEOffRef)
        End Get
    End Property

    ''' <summary>
    ''' Takes the current values as the baseline that the Touched_ flags compare against.
    ''' </summary>
    Public Sub SetOrigs()
        o_NESTEmployerReferenceNumber = NESTEmployerReferenceNumber : o_OrganizationName = OrganizationName
        o_EmployerStatus = EmployerStatus : o_NESTUserID = NESTUserID : o_NESTPassword = NESTPassword
        o_PAYEOffNo = PAYEOffNo : o_PAYEOffRef = PAYEOffRef
    End Sub

    ''' <summary>
    ''' Blanks every field for a record that is not saved yet and takes that as the baseline.
    ''' </summary>
    Public Sub InitNew()
        NESTEmployerID = 0 : NESTEmployerReferenceNumber = "" : OrganizationName = "" : EmployerStatus = ""
        NESTUserID = "" : NESTPassword = "" : PAYEOffNo = "" : PAYEOffRef = ""
        SetOrigs()
    End Sub

    ''' <summary>
    ''' A record not yet saved with nothing entered in it.
    ''' </summary>
    Public ReadOnly Property IsBlank As Boolean
        Get
            Return NESTEmployerID <= 0 AndAlso NESTEmployerReferenceNumber = "" AndAlso OrganizationName = "" AndAlso
                NESTUserID = "" AndAlso NESTPassword = "" AndAlso PAYEOffNo = "" AndAlso PAYEOffRef = ""
        End Get
    End Property

    ''' <summary>
    ''' True when any field differs from its value at the last SetOrigs.
    ''' </summary>
    Public ReadOnly Property IsTouched As Boolean
        Get
            Return Touched_NESTEmployerReferenceNumber OrElse Touched_OrganizationName OrElse Touched_EmployerStatus OrElse
                Touched_NESTUserID OrElse Touched_NESTPassword OrElse Touched_PAYEOffNo OrElse Touched_PAYEOffRef
        End Get
    End Property

End Class
