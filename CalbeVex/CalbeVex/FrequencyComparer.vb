' Decides whether two frequencies match under a per-country offset, and lists the values that
' would match a given one. Both methods pick the same offset from the country code. A match means
' exact equality or a difference of exactly that offset, not anything in between.
Namespace CalbeVex
Public Class FrequencyComparer

	Public Shared Function IsEquals(ByVal countryCode As Short, ByVal freq1 As UInt32, ByVal freq2 As UInt32) As Boolean
		Dim fDiff As Integer
		Select Case countryCode
			Case CV247Constants.AUS_COUNTRY_CODE
				fDiff = 125
			Case CV247Constants.GBR_COUNTRY_CODE
				fDiff = 167
			Case Else 'US, NZ, CA,...
				fDiff = 0
		End Select

		' Values above Int32.MaxValue make Convert.ToInt32 throw OverflowException. Example with
		' the AUS code: freq1 100000 matches 99875, 100000 or 100125 only, while 100050 does not.
		Dim f1 As Integer = Convert.ToInt32(freq1)
		Dim f2 As Integer = Convert.ToInt32(freq2)

		If f1 <> f2 AndAlso f1 + fDiff <> f2 AndAlso f1 - fDiff <> f2 Then
			Return False
		End If
		Return True
	End Function

	Public Shared Function GetAcceptableFrequencies(ByVal countryCode As Short, ByVal freq1 As UInt32) As Integer()
		Dim fDiff As Integer
		Select Case countryCode
			Case CV247Constants.AUS_COUNTRY_CODE
				fDiff = 125
			Case CV247Constants.GBR_COUNTRY_CODE
				fDiff = 167
			Case Else 'US, NZ, CA,...
				fDiff = 0
		End Select
		Dim f1 As Integer = Convert.ToInt32(freq1)
		' With an offset of zero, all three entries equal f1.
		Dim frequencies(2) As Integer
		frequencies(0) = f1
		frequencies(1) = f1 - fDiff
		frequencies(2) = f1 + fDiff
		Return frequencies
	End Function

End Class
End Namespace
