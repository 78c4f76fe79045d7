Namespace My
Partial Class MyApplication

    ''' <summary>
    ''' Only set at startup, after the licence check and database upgrade succeed. Until then, or if
    ''' startup is cancelled, it stays Nothing.
    ''' </summary>
    Public AdvSetting As VELROLIXAdvancedSettings.AdvSettings      'Definition for options
    Public DataCon As AlveNia.DataConnection           'Connection to the database
    Public AllowXML As Boolean

    Public ReadOnly Property DefExt As String
        Get
            Return ".xml"
        End Get
    End Property
    Public ReadOnly Property FilterText As String             'A filter to displayed a selection of files
        Get
            Return "xml|*.xml"
        End Get
    End Property
    ''' <summary>
    ''' Filter indexes start at 1, so this picks the single xml entry in FilterText.
    ''' </summary>
    Public ReadOnly Property FilterIndex As Integer           'Filter to XML files by default
        Get
            Return 1
        End Get
    End Property

End Class
End Namespace
