' Produces sort orders as arrays of original indices: in each result, position k holds the index
' of the element that belongs k-th for the requested SortOrder. Get_QuickSortInteger uses
' Array.Sort with a key array and sorts the caller's array along the way. The typed Get_Sort
' functions instead run a quadratic selection pass over a used-flag array and only read their
' input. Sort_String applies Get_SortString to build the sorted strings themselves, and
' LogicalStringComparer is a standalone comparer over the Windows shell's logical string
' comparison.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Module MySrt


    ''' <summary>
    ''' Array.Sort(keys, items) sorts List itself in place and moves dic in step, so the caller's
    ''' array comes back ascending and dic maps each sorted slot to its former index. Array.Sort is
    ''' not stable, so equal values may come out in any index order. Descending is the reversed
    ''' ascending order, and any other Dir yields ascending. An empty List gives UBound -1 and so an
    ''' empty result.
    ''' </summary>
    Public Function Get_QuickSortInteger(List() As Integer, Dir As SortOrder) As Integer()

        Dim dic(UBound(List, 1)) As Integer
        For i As Integer = 0 To UBound(List, 1)
            dic(i) = i
        Next

        ' SORT LISTS BY VALUE, FROM LOWEST TO HIGHEST
        Array.Sort(List, dic)

        If Dir = SortOrder.Descending Then
            Array.Reverse(dic)
        End If
        Return dic

    End Function

    ''' <summary>
    ''' Selection over indices: each outer pass scans every unmarked slot, keeps the best value
    ''' seen, records its index in dic and marks it in AList, costing n squared comparisons while
    ''' List stays unchanged. Strict comparison keeps the earliest index among equal values, so ties
    ''' keep index order in both directions. Example: {5, 2, 5, 1} ascending gives {3, 1, 0, 2}, and
    ''' descending gives {0, 2, 1, 3}. Any Dir other than Ascending takes the descending branch.
    ''' </summary>
    Public Function Get_SortInteger(List() As Integer, Dir As SortOrder) As Integer()

        If IsNothing(List) Then
            Return Nothing
        End If
        Dim dic(UBound(List, 1)) As Integer
        ' AList(k) becomes True once index k has been placed, so each index appears in dic exactly
        ' once.
        Dim AList(UBound(List, 1)) As Boolean
        Dim SmallVal As Integer
        Dim BigVal As Integer
        Dim SmallIXInit As Integer

        Dim i As Integer = 0

        If Dir = SortOrder.Ascending Then
            '17.Feb info! #39
            BigVal = Integer.MinValue
            For ix As Integer = 0 To UBound(List, 1)

                ' -1 means no candidate yet, so the first unmarked slot is taken without
                ' comparing, and whatever SmallVal held from the previous pass does not matter.
                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse List(Cnt1) < SmallVal) Then
                        SmallIXInit = Cnt1
                        SmallVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                BigVal = SmallVal
                i += 1
            Next
        Else
            SmallVal = Integer.MaxValue
            For ix As Integer = 0 To UBound(List, 1)

                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    ' Same scan keeping the largest unmarked value; the first unmarked slot again
                    ' seeds the pass through the -1 check.
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse BigVal < List(Cnt1)) Then
                        SmallIXInit = Cnt1
                        BigVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                SmallVal = BigVal
                i += 1
            Next
        End If
        Return dic

    End Function
    ''' <summary>
    ''' Same selection algorithm and tie rule as Get_SortInteger, applied to Long values; a Nothing
    ''' array returns Nothing instead of indices.
    ''' </summary>
    Public Function Get_SortLong(List() As Long, Dir As SortOrder) As Integer()

        If IsNothing(List) Then
            Return Nothing
        End If
        Dim dic(UBound(List, 1)) As Integer
        Dim AList(UBound(List, 1)) As Boolean
        Dim SmallVal As Long
        Dim BigVal As Long
        Dim SmallIXInit As Integer

        Dim i As Integer = 0

        If Dir = SortOrder.Ascending Then
            '17.Feb info! #39
            BigVal = Long.MinValue
            For ix As Integer = 0 To UBound(List, 1)

                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse List(Cnt1) < SmallVal) Then
                        SmallIXInit = Cnt1
                        SmallVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                BigVal = SmallVal
                i += 1
            Next
        Else
            SmallVal = Long.MaxValue
            For ix As Integer = 0 To UBound(List, 1)

                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse BigVal < List(Cnt1)) Then
                        SmallIXInit = Cnt1
                        BigVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                SmallVal = BigVal
                i += 1
            Next
        End If
        Return dic

    End Function
    ''' <summary>
    ''' Same selection as Get_SortInteger for Double values. A NaN compares False against
    ''' everything, so it is chosen exactly in the pass where it is the first unmarked slot, and its
    ''' output position therefore depends on where it sits in List.
    ''' </summary>
    Public Function Get_SortDouble(List() As Double, Dir As SortOrder) As Integer()

        If IsNothing(List) Then
            Return Nothing
        End If
        Dim dic(UBound(List, 1)) As Integer
        Dim AList(UBound(List, 1)) As Boolean
        Dim SmallVal As Double
        Dim BigVal As Double
        Dim SmallIXInit As Integer

        Dim i As Integer = 0

        If Dir = SortOrder.Ascending Then
            '17.Feb info! #39
            BigVal = Double.MinValue
            For ix As Integer = 0 To UBound(List, 1)

                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse List(Cnt1) < SmallVal) Then
                        SmallIXInit = Cnt1
                        SmallVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                BigVal = SmallVal
                i += 1
            Next
        Else
            SmallVal = Double.MaxValue
            For ix As Integer = 0 To UBound(List, 1)

                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse BigVal < List(Cnt1)) Then
                        SmallIXInit = Cnt1
                        BigVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                SmallVal = BigVal
                i += 1
            Next
        End If
        Return dic

    End Function
#Region "Class for Srting sorting"
    'Sort ambigious characters with numbers as Explorer compareses for example :
    Public Class LogicalStringComparer
        Implements IComparer, IComparer(Of String)

        ''' <summary>
        ''' StrCmpLogicalW compares runs of digits by numeric value, so "file2" orders before
        ''' "file10", and returns a negative, zero or positive Int32 as IComparer expects.
        ''' </summary>
        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
            Return StrCmpLogicalW(x, y)
        End Function

        ''' <summary>
        ''' The non-generic path converts both operands with ToString, so a Nothing operand raises
        ''' NullReferenceException before the native call is reached.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Return Compare(x.ToString(), y.ToString())
        End Function

        <DllImport("shlwapi.dll", EntryPoint:="StrCmpLogicalW", ExactSpelling:=True, CharSet:=CharSet.Unicode)> _
        Private Shared Function StrCmpLogicalW(ByVal x As String, ByVal y As String) As Int32
        End Function
    End Class
#End Region
    ''' <summary>
    ''' Same selection scheme, but the tests use &lt;=, so among equal strings the last unmarked
    ''' index wins each pass and ties come out in reverse index order. Example: {"b", "a", "b"}
    ''' ascending gives {1, 2, 0}, and descending gives {2, 0, 1}.
    ''' </summary>
    Public Function Get_SortString(List() As String, Dir As SortOrder) As Integer()

        If IsNothing(List) Then
            Return Nothing
        End If
        Dim dic(UBound(List, 1)) As Integer
        Dim AList(UBound(List, 1)) As Boolean
        Dim SmallVal As String
        Dim BigVal As String
        Dim SmallIXInit As Integer

        Dim i As Integer = 0

        If Dir = SortOrder.Ascending Then
            '17.Feb info! #39
            For ix As Integer = 0 To UBound(List, 1)

                ' -1 means no candidate yet in this pass, so the first unmarked string becomes
                ' the start value, even when it is Nothing.
                SmallVal = Nothing
                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) Then
                        If SmallIXInit < 0 OrElse List(Cnt1) <= SmallVal Then
                            SmallIXInit = Cnt1
                            SmallVal = List(Cnt1)
                        End If
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                i += 1
            Next
        Else
            For ix As Integer = 0 To UBound(List, 1)

                BigVal = Nothing
                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) Then
                        ' Mirror of the ascending test; <= again lets a later equal string replace
                        ' the current candidate.
                        If SmallIXInit < 0 OrElse BigVal <= List(Cnt1) Then
                            SmallIXInit = Cnt1
                            BigVal = List(Cnt1)
                        End If
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                i += 1
            Next
        End If
        Return dic

    End Function
    ''' <summary>
    ''' Same selection and strict-comparison tie rule as Get_SortInteger, applied to Date values.
    ''' List is passed ByRef but is only read here, so the caller's array is left as it was.
    ''' </summary>
    Public Function Get_SortDate(ByRef List() As Date, Dir As SortOrder) As Integer()

        If IsNothing(List) Then
            Return Nothing
        End If
        Dim dic(UBound(List, 1)) As Integer
        Dim AList(UBound(List, 1)) As Boolean
        Dim SmallVal As Date
        Dim BigVal As Date
        Dim SmallIXInit As Integer

        Dim i As Integer = 0

        If Dir = SortOrder.Ascending Then
            '17.Feb info! #39
            BigVal = Date.MinValue
            For ix As Integer = 0 To UBound(List, 1)

                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse List(Cnt1) < SmallVal) Then
                        SmallIXInit = Cnt1
                        SmallVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                BigVal = SmallVal
                i += 1
            Next
        Else
            SmallVal = Date.MaxValue
            For ix As Integer = 0 To UBound(List, 1)

                SmallIXInit = -1
                For Cnt1 As Integer = 0 To UBound(List, 1)
                    If Not AList(Cnt1) AndAlso (SmallIXInit < 0 OrElse BigVal < List(Cnt1)) Then
                        SmallIXInit = Cnt1
                        BigVal = List(Cnt1)
                    End If
                Next
                dic(i) = SmallIXInit
                AList(SmallIXInit) = True
                SmallVal = BigVal
                i += 1
            Next
        End If
        Return dic

    End Function
    ''' <summary>
    ''' Builds a new array holding the strings of List in the order given by Get_SortString, leaving
    ''' List unchanged; a Nothing List returns Nothing. An empty List yields an empty array, since
    ''' the index array's UBound is then -1.
    ''' </summary>
    Public Function Sort_String(ByVal List() As String, Dir As SortOrder) As String()

        Dim Sorted() As String = Nothing
        Dim Idx() As Integer
        If IsNothing(List) Then Return Sorted
        Idx = Get_SortString(List, Dir)
        ReDim Sorted(UBound(Idx, 1))
        For i As Integer = 0 To UBound(Idx, 1)
            ' Idx(i) is an original position, so this copies the strings in sorted order, and
            ' equal strings keep the reverse-index tie order from Get_SortString.
            Sorted(i) = List(Idx(i))
        Next
        Return Sorted

    End Function

End Module
