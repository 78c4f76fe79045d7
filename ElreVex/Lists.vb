''' <summary>
''' Binds lists of text items that carry reference numbers to combo boxes and list boxes, and
''' selects an item by reference. ListFlds is a BindingList of ListFld rows, and its AddRow sets
''' each row's ID to that row's position. SetLFList relies on this and uses the matched ID directly
''' as the SelectedIndex. InitList binds a list and clears the selection, so SetLFList is called
''' afterwards to pick a row. TaxYearsList fills itself with tax-year rows whose Ref and AltRef both
''' hold the year in which that tax year ends.
''' </summary>
Public Module Lists
    Public Sub SetLFList(ByRef cbo As ComboBox, Optional ByVal R As Long = 0, Optional ByVal AR As Long = 0)
        Dim LF As ListFld
        ' Stays -1 when no row matches or when both references are zero, which leaves the box with
        ' nothing selected.
        Dim ps As Integer = -1

        If R <> 0 Or AR <> 0 Then
            For Each LF In cbo.Items
                ' A nonzero R takes priority, and AltRef is searched only when R is zero. The
                ' first matching row wins.
                If R <> 0 Then
                    If LF.Ref = R Then
                        ' ID equals the row's position only for rows added through AddRow; for
                        ' example, the third row added has ID 2.
                        ps = LF.ID
                        Exit For
                    End If
                Else
                    If LF.AltRef = AR Then
                        ps = LF.ID
                        Exit For
                    End If
                End If
            Next
        End If
        cbo.SelectedIndex = ps
    End Sub
    ''' <summary>
    ''' Binding a DataSource selects its first row, so the index is reset afterwards to start with
    ''' no selection. The Text property is what the box displays.
    ''' </summary>
    Public Sub InitList(ByRef Cbo As ComboBox, L As ListFlds)
        'initialises a combobox with a list
        Cbo.DataSource = L
        Cbo.DisplayMember = "Text"
        ' displayed text
        Cbo.SelectedIndex = -1
    End Sub
    Public Sub InitList(ByRef Lst As ListBox, L As ListFlds)
        'initialises a listbox with a list
        Lst.DataSource = L
        Lst.DisplayMember = "Text"
        ' displayed text
        Lst.SelectedIndex = -1
    End Sub
    Public Class ListFld 'is used for random lists
        Private m_ID As Integer
        Public Property ID() As Integer
            Get
                Return m_ID
            End Get
            Set(ByVal Value As Integer)
                m_ID = Value
            End Set
        End Property
        'Text of List Item
        Private m_Text As String
        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal Value As String)
                m_Text = Value
            End Set
        End Property
        'Ref of List Item
        Private m_Ref As Integer
        Public Property Ref() As Integer
            Get
                Return m_Ref
            End Get
            Set(ByVal Value As Integer)
                m_Ref = Value
            End Set
        End Property
        'AltRef of List Item
        Private m_AltRef As Integer
        Public Property AltRef() As Integer
            Get
                Return m_AltRef
            End Get
            Set(ByVal Value As Integer)
                m_AltRef = Value
            End Set
        End Property
        ''' <summary>
        ''' Every constructor uses this. Any field left out keeps its default, so a row built
        ''' without an ID has ID -1, and a SetLFList match on it selects nothing.
        ''' </summary>
        Private Sub Init(Optional ByVal fTxt As String = "", Optional fRef As Integer = 0, Optional ByVal fAltRef As Integer = 0, Optional ByVal fID As Integer = -1)
            m_AltRef = fAltRef
            m_Text = fTxt
            m_Ref = fRef
            m_ID = fID
        End Sub

        Public Sub New()
            Init()
        End Sub
        Public Sub New(ByVal fTxt As String)
            Init(fTxt)
        End Sub
        Public Sub New(ByVal fTxt As String, ByVal fRef As Integer)
            Init(fTxt, fRef)
        End Sub
        Public Sub New(ByVal fTxt As String, ByVal fRef As Integer, ByVal fAltRef As Integer)
            Init(fTxt, fRef, fAltRef)
        End Sub
        Public Sub New(ByVal fTxt As String, ByVal fRef As Integer, ByVal fAltRef As Integer, ByVal fID As Integer)
            Init(fTxt, fRef, fAltRef, fID)
        End Sub

        Public Overrides Function ToString() As String
            Return m_Text
        End Function
    End Class
    Public Class ListFlds
        Inherits System.ComponentModel.BindingList(Of ListFld)
        Public Sub ClearList()
            Me.Clear()
        End Sub

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Inserting at Count appends. The ID is the count before the insert, so IDs run 0, 1, 2 in
        ''' list order.
        ''' </summary>
        Public Sub AddRow(ByVal Txt As String, ByVal Ref As Integer, ByVal AltRef As Integer)
            Dim i As Integer
            i = Me.Count
            Me.Insert(i, New ListFld(Txt, Ref, AltRef, i))
        End Sub
    End Class
    Public Class TaxYearsList
        Inherits ListFlds
        Public Sub New() 'the default is to include TY 2012 -> 2014
            Init(False)
        End Sub
        Public Sub New(ByVal Use1516On As Boolean)
            Init(Use1516On)
        End Sub
        ''' <summary>
        ''' With ToCurrentYear the list goes on after 2017-18 up to the current tax year.
        ''' </summary>
        Public Sub New(ByVal Use1516On As Boolean, ByVal ToCurrentYear As Boolean)
            Init(Use1516On)
            If ToCurrentYear Then
                ' The tax year starts on 6 April, so before that day the current calendar year is
                ' still the ending year, and from then on it is the next one. For Y = 2019 the row
                ' is "2018-19" with Ref and AltRef 2019. If LastYear is below 2019, no rows are
                ' added.
                Dim LastYear As Integer = Today.Year + If(Today < New Date(Today.Year, 4, 6), 0, 1)
                For Y As Integer = 2019 To LastYear
                    AddRow(CStr(Y - 1) & "-" & Right(CStr(Y), 2), Y, Y)
                Next
            End If
        End Sub
        ''' <summary>
        ''' With Use1516On true the list starts at 2015-16, otherwise at 2012-13. Either way it ends
        ''' at 2017-18, which is where the constructor's loop continues.
        ''' </summary>
        Public Sub Init(ByVal Use1516On As Boolean)
            If Not Use1516On Then
                AddRow("2012-13", 2013, 2013)
                AddRow("2013-14", 2014, 2014)
                AddRow("2014-15", 2015, 2015)
            End If
            AddRow("2015-16", 2016, 2016)
            AddRow("2016-17", 2017, 2017)
            AddRow("2017-18", 2018, 2018)
        End Sub
    End Class
End Module
