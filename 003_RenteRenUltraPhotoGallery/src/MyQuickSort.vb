''' <summary>
''' Sorts FileInfo arrays in place by ascending CreationTime and binary-searches such a sorted array
''' for the first file created after a date; GetNewFilesIndex relies on QuickSort having run over
''' the whole array first.
''' </summary>
Public Class MyQuickSort

	'Partitions
	Private Shared Function Partition(ByVal arr() As System.IO.FileInfo, ByVal low As Integer, ByVal high As Integer) As Integer
		' The first element is the pivot; swaps move it around and it is written back at its final
		' index.
		Dim midItem As System.IO.FileInfo = arr(low)

		While low < high

			While low < high AndAlso arr(high).CreationTime >= midItem.CreationTime
				high -= 1
			End While

			Swap(arr(high), arr(low))

			While low < high AndAlso arr(low).CreationTime <= midItem.CreationTime
				low += 1
			End While

			Swap(arr(high), arr(low)) ' Философское "low" введено затем, что на этом шаге его значение должно сохраниться от предыдущего swap-a
		End While

		arr(low) = midItem
		Return low
	End Function

	Private Shared Sub Swap(ByRef i As System.IO.FileInfo, ByRef j As System.IO.FileInfo)
		Dim t As System.IO.FileInfo = i
		i = j
		j = t
	End Sub

	Public Shared Sub QuickSort(ByVal arr() As System.IO.FileInfo, ByVal low As Integer, ByVal high As Integer)
		If low <= high - 1 Then
			Dim middle As Integer = Partition(arr, low, high)
			QuickSort(arr, low, middle - 1)
			QuickSort(arr, middle + 1, high)
		End If
	End Sub

	Public Shared Function GetNewFilesIndex(ByVal arr() As System.IO.FileInfo, ByVal createdBefore As Date) As Integer
		If arr.Length = 0 Then Return 0

		Dim low As Integer = 0
		Dim high As Integer = arr.Length - 1
		Dim middle As Integer

		While low <> high

			If high - low = 1 Then
				If arr(low).CreationTime > createdBefore Then Return low
				If arr(high).CreationTime > createdBefore Then Return high
				Return high + 1
			End If

			' CType rounds the Double to nearest even, so low 0, high 3 gives middle 2.
			middle = low + CType(((high - low) / 2), Integer)
			If arr(middle).CreationTime > createdBefore Then
				high = middle
			Else
				low = middle
			End If
		End While

		' Reached only for a one-element array; returning Length means no file is newer.
		If arr(low).CreationTime > createdBefore Then Return low
		Return low + 1
	End Function

End Class
