''' <summary>
''' Sorts in place with a middle-element quicksort: the pivot is vData((Low+Hi)\2), so Low=0, Hi=4
''' picks index 2; L and H close in, swapping pairs in both arrays at once, then each unsorted side
''' recurses. Arrays are references, so passing them ByVal still reorders the caller's arrays; a
''' non-array vData or Hi&lt;=Low returns untouched, and vData2 needs every index in Low..Hi.
''' </summary>
Module mSort

    'Sorts vData between Low and Hi in ascending order and moves the
    'elements of vData2 along with their partners in vData.
    Public Sub QuickSort(ByVal vData As Object, ByVal vData2 As Object, ByVal Low As Int64, ByVal Hi As Int64)
        If IsArray(vData) Then
            Dim L As Int64 = Low
            Dim H As Int64 = Hi

            If Hi <= Low Then
                Return
            End If

            Dim vMid As Object = vData((L + H) \ 2)
            Dim vMid2 As Object = vData2((L + H) \ 2)
            Do While L <= H
                Do While (vData(L) < vMid) And (L < Hi)
                    L += 1
                Loop

                Do While (vMid < vData(H)) And (H > Low)
                    H -= 1
                Loop

                If L <= H Then
                    Dim vSwap As Object = vData(L)
                    vData(L) = vData(H)
                    vData(H) = vSwap

                    Dim vSwap2 As Object = vData2(L)
                    vData2(L) = vData2(H)
                    vData2(H) = vSwap2

                    L += 1
                    H -= 1
                End If
            Loop

            If Low < H Then QuickSort(vData, vData2, Low, H)
            If L < Hi Then QuickSort(vData, vData2, L, Hi)
        End If
    End Sub

End Module
