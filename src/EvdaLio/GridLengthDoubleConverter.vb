Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

' Permet de lier la taille d'une ligne/colonne (de Double) avec un GridLength
Public NotInheritable Class GridLengthDoubleConverter
	Implements IValueConverter

	' Transforme un Double value vers un GridLength
	Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
		' The value must convert to Double, and this constructor gives a pixel length.
		Return New GridLength(CDbl(value))
	End Function

	' Transforme un GridLength target vers un Double
	Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		' Only the number is returned, so a star size 2* comes back as 2 and the unit is lost.
		Return DirectCast(value, GridLength).Value
	End Function
End Class
