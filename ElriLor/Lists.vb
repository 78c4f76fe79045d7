''' <summary>
''' Holds bindable pick-lists for the user interface. Each ListFld is one entry with a display Text,
''' a Ref value and a positional ID. ListFlds is a BindingList of them that numbers rows as they are
''' appended, and the two InitList overloads bind such a list to a ComboBox or ListBox that shows
''' Text. NICList and TCPTypeList are fixed lists filled in their constructors, and NICList changes
''' its letters according to the tax-year-end it is given.
''' </summary>
Module Lists


    ''' <summary>
    ''' One list entry. ToString returns Text, so a control that falls back to ToString shows the
    ''' same caption as one bound through DisplayMember.
    ''' </summary>
    Public Class ListFld
        Public Property ID As Integer
        Public Property Text As String
        Public Property Ref As String
        ''' <summary>
        ''' Shared by every constructor. Entries built without an ID get -1, and fID is narrowed
        ''' with CInt, which throws for values outside the Integer range.
        ''' </summary>
        Private Sub Init(Optional ByVal fTxt As String = "", Optional ByVal fRef As String = "", Optional ByVal fID As Long = -1)
            Text = fTxt
            Ref = fRef
            ID = CInt(fID)
        End Sub
        Public Sub New()
            Init()
        End Sub
        Public Sub New(ByVal fTxt As String)
            Init(fTxt)
        End Sub
        Public Sub New(ByVal fTxt As String, ByVal fRef As String)
            Init(fTxt, fRef)
        End Sub
        Public Sub New(ByVal fTxt As String, ByVal fRef As String, ByVal fID As Integer)
            Init(fTxt, fRef, fID)
        End Sub


        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    Public Class ListFlds : Inherits System.ComponentModel.BindingList(Of ListFld)
        Public Sub New()

        End Sub
        Public Sub ClearList()
            Clear()
        End Sub
        Public Sub AddRow(ByVal Txt As String, ByVal Ref As String)
            ' The ID is the row count before insertion, so rows added in turn get IDs 0, 1, 2 and
            ' so on. Inserting at Count appends to the end, and after ClearList numbering starts
            ' again at 0.
            Dim N As New ListFld(Txt, Ref, Count)
            Insert(Count, N)
        End Sub
        Public Sub AddRow(ByVal Txt As String)
            ' The one-argument form uses the text as its Ref too, so AddRow("A") gives Text and
            ' Ref both "A".
            Dim N As New ListFld(Txt, Txt, Count)
            Insert(Count, N)
        End Sub
    End Class

    Public Sub InitList(ByRef Cbo As ComboBox, L As ListFlds)
        Cbo.DataSource = L
        Cbo.DisplayMember = "Text"
        ' Binding a data source selects the first row; setting -1 leaves the control with nothing
        ' selected until the user picks an entry.
        Cbo.SelectedIndex = -1
    End Sub
    Public Sub InitList(ByRef Lst As ListBox, L As ListFlds)
        Lst.DataSource = L
        Lst.DisplayMember = "Text"
        Lst.SelectedIndex = -1
    End Sub
    Public Class NICList : Inherits ListFlds
        ''' <summary>
        ''' The letters depend on UseTaxYearEnd. 2016 gives A B C D E I J K L M N O P Q R T V W X Y
        ''' Z, and 2017 or later gives A B C G H J M P Q R T W X Y Z. 2015 or earlier gives A B C D
        ''' E J L N O Q R T W X. IDs are positional, so a letter's ID moves with the year: J is 6
        ''' for 2016 but 5 for 2017.
        ''' </summary>
        Public Sub New(ByVal UseTaxYearEnd As Integer)
            AddRow("A")
            AddRow("B")
            AddRow("C")
            If UseTaxYearEnd <= 2016 Then
                AddRow("D")
            End If
            If UseTaxYearEnd <= 2016 Then
                AddRow("E")
            End If
            If UseTaxYearEnd >= 2017 Then
                AddRow("G")
            End If

            If UseTaxYearEnd >= 2017 Then
                AddRow("H")
            End If

            If UseTaxYearEnd = 2016 Then
                AddRow("I")
            End If

            AddRow("J")
            If UseTaxYearEnd = 2016 Then
                AddRow("K")
            End If
            If UseTaxYearEnd <= 2016 Then
                AddRow("L")
            End If

            If UseTaxYearEnd >= 2016 Then
                AddRow("M")
            End If

            If UseTaxYearEnd <= 2016 Then
                AddRow("N")
            End If

            If UseTaxYearEnd <= 2016 Then
                AddRow("O")
            End If

            If UseTaxYearEnd >= 2016 Then
                AddRow("P")
            End If

            AddRow("Q")
            AddRow("R")
            AddRow("T")
            If UseTaxYearEnd = 2016 Then
                AddRow("V")
            End If
            AddRow("W")
            AddRow("X")
            If UseTaxYearEnd >= 2016 Then
                AddRow("Y")
            End If
            If UseTaxYearEnd >= 2016 Then
                AddRow("Z")
            End If
        End Sub
    End Class
    Public Class TCPTypeList : Inherits ListFlds
        Public Sub New()
            ' The first row has an empty Ref, so choosing N/A yields a blank code; every other row
            ' carries its leading letter as Ref.
            AddRow("N/A", "")
            AddRow("A. Trivial Commutation Lump Sum (TCLS)", "A")
            AddRow("B. Small Pot Lump Sum (Personal Pension)", "B")
            AddRow("C. Small Pot Lump Sum (Occupational Pension)", "C")
        End Sub
    End Class
End Module
