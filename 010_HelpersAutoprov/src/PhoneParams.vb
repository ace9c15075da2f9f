' Parses, merges and serializes phone parameter strings made of "|"-separated name=value entries.
' StringToAprParams turns a cleaned string into AprParam items, and MergeParams layers three
' levels so that a name in level 3 overrides level 2, which overrides level 1. GetAprParam,
' GetAprParamValue, SetAprParamValue and SerializeAprParams read, update and rebuild the list. The
' skip list lives as the value of the parameter named "\SkipList", itself "::"-separated
' name=value pairs parsed into AprSkipParam items, and SetAprSkipValue rewrites that value in the
' list.
Imports System.Collections.Generic
Imports System.Text
Imports System.Web

Public Class PhoneParams
#Region " AprParam structure "

    Public Class AprParam
        Public Name As String
        Public Value As String

        Public Sub New(ByVal _name As String, ByVal _value As String)
            Me.Name = _name
            Me.Value = _value
            ' Only one trailing "=" is removed, so "x==" becomes "x=", and a name passed with its
            ' separator matches the stored name.
            If Me.Name <> "" AndAlso Me.Name.EndsWith("=") Then Me.Name = Me.Name.Substring(0, Me.Name.Length - 1)
        End Sub
    End Class

    Public Class AprSkipParam
        Public Name As String
        Public SkipValueString As String
        Public SkipValueType As Enums.SkipListValue

        ''' <summary>
        ''' SkipValueType is matched to a SkipListValue member name ignoring case, e.g. "exists"
        ''' gives Exists; empty or unknown text such as "Yes" leaves NotSet while SkipValueString
        ''' keeps "Yes".
        ''' </summary>
        Public Sub New(ByVal _name As String, ByVal _value As String)
            Me.Name = _name

            If Me.Name <> "" AndAlso Me.Name.EndsWith("=") Then Me.Name = Me.Name.Substring(0, Me.Name.Length - 1)

            Me.SkipValueString = _value
            If Me.SkipValueString > "" Then
                For Each enumItem As Object In [Enum].GetValues(GetType(Enums.SkipListValue))
                    If Me.SkipValueString.ToUpper = [Enum].GetName(GetType(Enums.SkipListValue), enumItem).ToUpper Then Me.SkipValueType = enumItem : Exit For
                Next enumItem
            End If
        End Sub
    End Class

#End Region

#Region " AprParams functions "

    Public Shared Function GetDbAprParams(ByVal params01 As String, ByVal params02 As String, ByVal params03 As String) As List(Of AprParam)
        Dim aprParams As List(Of AprParam) = MergeParams(params01, params02, params03)

        Return aprParams
    End Function
    Public Shared Function GetDbAprParams(ByVal drParams01 As DataRow, ByVal drParams02 As DataRow, ByVal drParams03 As DataRow) As List(Of AprParam)
        Dim params01 As String = ""
        Dim params02 As String = ""
        Dim params03 As String = ""
        ' The row's "params" column is assigned to a String, and a missing row counts as an empty
        ' level.
        If drParams01 IsNot Nothing Then params01 = drParams01("params")
        If drParams02 IsNot Nothing Then params02 = drParams02("params")
        If drParams03 IsNot Nothing Then params03 = drParams03("params")

        Dim aprParams As List(Of AprParam) = MergeParams(params01, params02, params03)

        Return aprParams
    End Function

    ''' <summary>
    ''' Splits at the first "=", so values may contain "=": "a=1|;b=2|c|d=x=y" yields a=1 and d=x=y,
    ''' dropping the ";" entry and the entry without "=".
    ''' </summary>
    Public Shared Function StringToAprParams(ByVal strParams As String, Optional ByVal isGroupParams As Boolean = False) As List(Of AprParam)
        Dim lstAprParams As New List(Of AprParam)

        strParams = Params.GetCleanParams(strParams, isGroupParams)

        Dim strArrParams As String() = Split(strParams, "|")

        For iParam As Integer = 0 To strArrParams.Length - 1
            Dim singleParam As String = strArrParams(iParam)
            If singleParam > "" AndAlso (singleParam.IndexOf("=") > -1 And Not singleParam.StartsWith(";")) Then
                Dim sName As String = singleParam.Substring(0, singleParam.IndexOf("="))
                Dim sValue As String = singleParam.Substring(singleParam.IndexOf("=") + 1)

                lstAprParams.Add(New AprParam(sName, sValue))
            End If
        Next iParam

        Return lstAprParams
    End Function

    Public Shared Function MergeParams(ByVal params01 As String, ByVal params02 As String, ByVal params03 As String) As List(Of AprParam)
        Dim paramsList01 As List(Of AprParam) = StringToAprParams(params01)
        Dim paramsList02 As List(Of AprParam) = StringToAprParams(params02)
        Dim paramsList03 As List(Of AprParam) = StringToAprParams(params03)

        Dim newParamList = MergeParams(paramsList01, paramsList02, paramsList03)

        Return newParamList
    End Function

    ''' <summary>
    ''' Level-1 names come first in their order, then names found only in level 3, then names only
    ''' in level 2; e.g. level 1 a=1,b=2, level 2 b=5,c=6, level 3 a=9 gives a=9, b=5, c=6.
    ''' </summary>
    Public Shared Function MergeParams(ByVal aprParams01 As List(Of AprParam), ByVal aprParams02 As List(Of AprParam), ByVal aprParams03 As List(Of AprParam)) As List(Of AprParam)
        Dim aprResultParams As New List(Of AprParam)

        For Each paramItem As AprParam In aprParams01
            Dim paramItemValue As String = paramItem.Value

            Dim itemParam03 As AprParam = GetAprParam(aprParams03, paramItem.Name)
            Dim itemParam02 As AprParam = GetAprParam(aprParams02, paramItem.Name)
            ' GetAprParam returns the first match, so a name repeated within a level uses its
            ' first value.
            If itemParam03 IsNot Nothing Then
                paramItemValue = itemParam03.Value
            ElseIf itemParam02 IsNot Nothing Then
                paramItemValue = itemParam02.Value
            End If
            ' Level-1 entries are new objects, but entries appended below are the very instances
            ' of levels 3 and 2, so a later SetAprParamValue on them also changes those input
            ' lists.
            aprResultParams.Add(New AprParam(paramItem.Name, paramItemValue))
        Next paramItem

        For Each itemParam3 As AprParam In aprParams03
            Dim itemOnResult As AprParam = GetAprParam(aprResultParams, itemParam3.Name)

            ' A name repeated in level 3 is added once, because its second copy is already in the
            ' result.
            If itemOnResult Is Nothing Then aprResultParams.Add(itemParam3)
        Next itemParam3

        For Each itemParam2 As AprParam In aprParams02
            Dim itemOnResult As AprParam = GetAprParam(aprResultParams, itemParam2.Name)

            If itemOnResult Is Nothing Then aprResultParams.Add(itemParam2)
        Next itemParam2

        Return aprResultParams
    End Function

    ''' <summary>
    ''' Returns the first item whose name equals paramName, or Nothing when none does.
    ''' </summary>
    Friend Shared Function GetAprParam(ByVal aprParams As List(Of AprParam), ByVal paramName As String) As AprParam
        Dim aprParam As AprParam = Nothing

        For Each item As AprParam In aprParams
            If item.Name = paramName Then
                aprParam = item
                Exit For
            End If
        Next item

        Return aprParam
    End Function

    ''' <summary>
    ''' Returns "" both for a missing name and for an empty value, so callers cannot tell them
    ''' apart.
    ''' </summary>
    Public Shared Function GetAprParamValue(ByVal aprParams As List(Of AprParam), ByVal paramName As String) As String
        Dim result As String = ""

        For Each item As AprParam In aprParams
            If item.Name = paramName Then
                result = item.Value
                Exit For
            End If
        Next item

        Return result
    End Function

    ''' <summary>
    ''' Changes the first matching item in place, otherwise appends. Matching uses the name as
    ''' given, so "a=" does not find "a", and the appended item's name is then trimmed to "a".
    ''' </summary>
    Public Shared Sub SetAprParamValue(ByRef aprParams As List(Of AprParam), ByVal paramName As String, ByVal paramValue As String)
        Dim isParamNameFound As Boolean = False
        Dim paramItem As AprParam

        For Each singleParamItem As AprParam In aprParams
            If singleParamItem.Name = paramName Then
                singleParamItem.Value = paramValue
                isParamNameFound = True
                Exit For
            End If
        Next singleParamItem

        If Not isParamNameFound Then
            paramItem = New AprParam(paramName, paramValue)
            aprParams.Add(paramItem)
        End If

    End Sub

    ''' <summary>
    ''' Joins the items as name=value with "|", the format StringToAprParams reads, as long as no
    ''' name contains "=" and no value contains "|"; an empty list gives "".
    ''' </summary>
    Public Shared Function SerializeAprParams(ByVal aprParams As List(Of AprParam)) As String
        Dim _sb As New StringBuilder

        For Each paramItem As AprParam In aprParams
            _sb.AppendFormat("{0}={1}{2}", paramItem.Name, paramItem.Value, "|")
        Next

        ' Removes the separator left after the last item.
        If _sb.Length > 0 Then _sb.Remove(_sb.Length - "|".Length, "|".Length)

        Return _sb.ToString
    End Function
#End Region

#Region " SkipList functions "
    ''' <summary>
    ''' Name of the parameter that holds the skip list, stored in the params string as
    ''' "\SkipList=...".
    ''' </summary>
    Friend Const SkipList As String = "\SkipList"

    ''' <summary>
    ''' Entries are split on "::", those without "=" are dropped, and unlike StringToAprParams there
    ''' is no cleaning and no ";" check.
    ''' </summary>
    Friend Shared Function StringToAprSkipParams(ByVal SkipListValue As String) As List(Of AprSkipParam)
        Dim lstAprSkipParams As New List(Of AprSkipParam)

        Dim strArrParams As String() = Split(SkipListValue, "::")

        For iParam As Integer = 0 To strArrParams.Length - 1
            Dim singleParam As String = strArrParams(iParam)
            If singleParam > "" AndAlso singleParam.IndexOf("=") > -1 Then
                Dim sName As String = singleParam.Substring(0, singleParam.IndexOf("="))
                Dim sValue As String = singleParam.Substring(singleParam.IndexOf("=") + 1)

                lstAprSkipParams.Add(New AprSkipParam(sName, sValue))
            End If
        Next iParam

        Return lstAprSkipParams
    End Function

    ''' <summary>
    ''' NotSet does nothing. Only names already in the skip list are updated: an absent name is not
    ''' added, and the list is rewritten without any entry that lacked "=".
    ''' </summary>
    Public Shared Sub SetAprSkipValue(ByRef aprParams As List(Of AprParam), ByVal paramName As String, ByVal skipValue As Enums.SkipListValue)
        If skipValue = Enums.SkipListValue.NotSet Then Exit Sub

        ' With no \SkipList parameter, this parses "" and the write below adds \SkipList with an
        ' empty value.
        Dim skipParams As List(Of AprSkipParam) = StringToAprSkipParams(PhoneParams.GetAprParamValue(aprParams, PhoneParams.SkipList))

        Dim _sb As New System.Text.StringBuilder
        For Each paramItem As AprSkipParam In skipParams
            If paramItem.Name = paramName Then
                ' The enum name is stored in upper case, e.g. Exists becomes "EXISTS"; the
                ' case-insensitive parse in AprSkipParam reads it back.
                paramItem.SkipValueString = [Enum].GetName(GetType(Enums.SkipListValue), skipValue).ToUpper
                paramItem.SkipValueType = skipValue
            End If
            _sb.AppendFormat("{0}={1}{2}", paramItem.Name, paramItem.SkipValueString, "::")
        Next

        If _sb.Length > 0 Then _sb.Remove(_sb.Length - "::".Length, "::".Length)

        ' Writes the rebuilt text back into the same list through SetAprParamValue.
        PhoneParams.SetAprParamValue(aprParams, PhoneParams.SkipList, _sb.ToString)
    End Sub
#End Region

End Class
