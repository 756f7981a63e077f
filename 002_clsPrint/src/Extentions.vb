Option Explicit On
Option Strict Off
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.IO.Ports
Imports Microsoft.PointOfService
Imports System.Web


Imports System.ServiceModel

Friend Module Extentions

#Region "Enheritges"


  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
  Public Function GetCssClass(alignment As Opos2Html.Alignment) As String

    Select Case alignment
      Case Opos2Html.Alignment.Center : Return "text-center"
      Case Opos2Html.Alignment.Right : Return "text-right"
      Case Opos2Html.Alignment.Left : Return "text-left"
      ' Unmapped values get no CSS class.
      Case Else : Return ""
    End Select

  End Function


  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
  Public Function GetCssClass(font As Opos2Html.Font) As String

    Select Case font
      Case Opos2Html.Font.Bold : Return "text-bold"
      Case Opos2Html.Font.DoubleWidth : Return "text-double-width"
      Case Opos2Html.Font.Normal : Return "text-normal"
      ' Unmapped values get no CSS class.
      Case Else : Return ""
    End Select
  End Function

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
  Public Function GetHtmlEncoded(text As String) As String
    ' Encode first, then replace spaces: the other order would turn each "&nbsp;" into
    ' "&amp;nbsp;". Non-breaking spaces stop the browser from collapsing runs of spaces, which
    ' keeps receipt columns lined up.
    Return System.Web.HttpUtility.HtmlEncode(text).Replace(" ", "&nbsp;")
  End Function


  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
  Public Function AllIndexesOf(sourceString As String, searchstring As String) As List(Of Integer)

    Dim IndexesList As New List(Of Integer) 'hier zal ik alle indexes van de char plaatsen 
    Dim index As Integer = sourceString.IndexOf(searchstring)

    While index <> -1
      IndexesList.Add(index) 'de char zal dan toegevoed worden in de list(of integer)
      ' Searching resumes past the whole match, so matches never overlap: "aaaa" searched for "aa"
      ' gives 0 and 2.
      index = sourceString.IndexOf(searchstring, index + searchstring.Length) 'je begint terug vanaf waar je gestopt bent

    End While

    Return IndexesList
  End Function

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
  Public Function ReplaceLastOccurrence(Source As String, Find As String, Replace As String) As String
    Dim place = Source.LastIndexOf(Find)

    ' When Find is absent the result is an empty string, not Source.
    If place = -1 Then Return String.Empty

    Dim result = Source.Remove(place, Find.Length).Insert(place, Replace)
    Return result
  End Function
#End Region
End Module
