' Reads and writes typed settings values in an XML document through XPathNavigator, for subclasses
' that hold concrete settings. Each Fetch method selects the first node matching an XPath relative
' to the navigator, parses its text and turns a missing node into SettingMissingException, or into
' the caller's default, and unparseable text into SettingFormatException. Most Put overloads turn
' the value into a string and delegate to the String overload, which creates, updates or deletes
' one child element. List helpers keep collections under an element named "<TypeName>_list", with
' one child per item named after the type, and IPersistableSettings items load and persist their
' own content. The ValidateBetween overloads check inclusive ranges on values that have already
' been fetched.
Option Strict On
Option Explicit On
Option Compare Binary
Option Infer Off

Imports System.Net.NetworkInformation
Imports System.Xml.XPath

Imports evtera.lib.Configuration
Imports Microsoft.SqlServer.Types
Imports obrenix.lib

Namespace Configuration
	''' <summary>
	''' Every helper is Protected and works only on the navigator it is passed; the class keeps no
	''' state of its own, so the caller decides which node is the settings root.
	''' </summary>
	Public MustInherit Class abstract_settings

		''' <summary>
		''' Required boolean; Boolean.TryParse accepts only "True" or "False" in any letter case,
		''' with surrounding whitespace allowed, so "1" or "yes" raises SettingFormatException.
		''' </summary>
		Protected Function FetchBoolean(
			 nav As XPathNavigator,
			 xpath As String
		) As Boolean
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			' SelectSingleNode yields the first match in document order, so if the XPath matches
			' several nodes the later ones are ignored.
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As Boolean
			If Not Boolean.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' The default is used only when the node is absent; an element that is present but empty
		''' has the text "", which fails TryParse and throws rather than falling back.
		''' </summary>
		Protected Function FetchBoolean(
			 nav As XPathNavigator,
			 xpath As String,
			 [default] As Boolean
		) As Boolean
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Dim value As Boolean
			If Not Boolean.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' Accepts 0 to 255; text such as "256" or "-1" fails Byte.TryParse and is reported as a
		''' format error, not as out of range.
		''' </summary>
		Protected Function FetchByte(
			 nav As XPathNavigator,
			 xpath As String
		) As Byte
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As Byte
			If Not Byte.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		Protected Function FetchByte(
			 nav As XPathNavigator,
			 xpath As String,
			 [default] As Byte
		) As Byte
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Dim value As Byte
			If Not Byte.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' A missing node returns the default; a present node's text is decoded by HexString, and
		''' only a FormatException from that conversion becomes SettingFormatException, while any
		''' other exception propagates.
		''' </summary>
		Protected Function FetchBytes(
			 nav As XPathNavigator,
			 xpath As String,
			 [default] As Byte()
		) As Byte()
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim value As String
			' Passing Nothing as the default lets a missing node be told apart from an empty
			' element, which comes back as "" and is still handed to HexString.
			value = FetchString(nav, xpath, Nothing)
			If value Is Nothing Then Return [default]

			Try
				Dim converter As HexString
				converter = New HexString(value)

				Return converter.Value
			Catch ex As FormatException
				Throw New SettingFormatException(Me, xpath, value)
			End Try
		End Function

		''' <summary>
		''' The required form relies on FetchString to raise SettingMissingException before any
		''' decoding is tried.
		''' </summary>
		Protected Function FetchBytes(
			 nav As XPathNavigator,
			 xpath As String
		) As Byte()
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim value As String
			value = FetchString(nav, xpath)

			Try
				Dim converter As HexString
				converter = New HexString(value)

				Return converter.Value
			Catch ex As FormatException
				Throw New SettingFormatException(Me, xpath, value)
			End Try
		End Function

		''' <summary>
		''' The "o" round-trip format matches what Put(DateTime) writes, so a stored value reads
		''' back with its Kind; other layouts, such as a short date, are rejected by ParseExact.
		''' </summary>
		Protected Function FetchDateTime(
			 nav As XPathNavigator,
			 xpath As String
		) As DateTime
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As DateTime
			Try
				value = DateTime.ParseExact(parm.Value, "o", Globalization.CultureInfo.InvariantCulture)
			Catch ex As FormatException
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try

			Return value
		End Function

		Protected Function FetchDateTime(
			 nav As XPathNavigator,
			 xpath As String,
			 [default] As DateTime
		) As DateTime
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Dim value As DateTime
			Try
				value = DateTime.ParseExact(parm.Value, "o", Globalization.CultureInfo.InvariantCulture)
			Catch ex As FormatException
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try

			Return value
		End Function

		''' <summary>
		''' Enum.Parse here is case-sensitive and takes a member name, a numeric string or a
		''' comma-separated list of flag names; the caller casts the returned [Enum] to the concrete
		''' type. Every exception from parsing becomes SettingFormatException.
		''' </summary>
		Protected Function FetchEnum(
			 nav As XPathNavigator,
			 xpath As String,
			 enumType As Type
		) As [Enum]
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Try
				Return CType([Enum].Parse(enumType, parm.Value), [Enum])
			Catch ex As Exception
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try
		End Function

		''' <summary>
		''' With fallbackToDefaultOnUnknownValue set to True, unparseable text returns the default
		''' instead of throwing; a missing node returns the default either way.
		''' </summary>
		Protected Function FetchEnum(
			 nav As XPathNavigator,
			 xpath As String,
			 enumType As Type,
			 [default] As [Enum],
			 Optional fallbackToDefaultOnUnknownValue As Boolean = False
		) As [Enum]
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Try
				Return CType([Enum].Parse(enumType, parm.Value), [Enum])
			Catch ex As Exception
				If fallbackToDefaultOnUnknownValue Then
					Return [default]
				Else
					Throw New SettingFormatException(Me, xpath, parm.Value)
				End If
			End Try
		End Function

		''' <summary>
		''' Under Option Compare Binary the check against "Null" is exact, so "null" or "NULL" is
		''' not matched here and goes on to SqlGeography.Parse.
		''' </summary>
		Protected Function FetchGeography(
			 nav As XPathNavigator,
			 xpath As String
		) As SqlGeography
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			' The literal text "Null" yields SqlGeography.Null rather than being parsed.
			If parm.Value = "Null" Then Return SqlGeography.Null

			Try
				Return SqlGeography.Parse(parm.Value)
			Catch ex As Exception
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try
		End Function

		Protected Function FetchGeography(
			 nav As XPathNavigator,
			 xpath As String,
			 [default] As SqlGeography
		) As SqlGeography
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			If parm.Value = "Null" Then Return SqlGeography.Null

			Try
				Return SqlGeography.Parse(parm.Value)
			Catch ex As Exception
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try
		End Function

		''' <summary>
		''' Covers the full Int32 range; "2147483648" overflows, fails TryParse and is therefore
		''' reported as a format error.
		''' </summary>
		Protected Function FetchInt(
					nav As XPathNavigator,
			 xpath As String
		) As Integer
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As Integer
			If Not Integer.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' Only a FormatException from PhysicalAddress.Parse is converted; any other exception from
		''' Parse propagates unchanged.
		''' </summary>
		Protected Function FetchPhysicalAddress(
					nav As XPathNavigator,
			 xpath As String
		) As PhysicalAddress
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Try
				Return PhysicalAddress.Parse(parm.Value)
			Catch ex As FormatException
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try
		End Function

		Protected Function FetchPhysicalAddress(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As PhysicalAddress
		) As PhysicalAddress
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Try
				Return PhysicalAddress.Parse(parm.Value)
			Catch ex As FormatException
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try
		End Function

		''' <summary>
		''' Same parsing as the required FetchInt; the default applies only when the node is absent.
		''' </summary>
		Protected Function FetchInt(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As Integer
		) As Integer
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Dim value As Integer
			If Not Integer.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' Turns the child elements of the selected node into a dictionary, with each child's Name
		''' as the key and its text as the value. An existing container with no element children
		''' gives an empty dictionary rather than an exception; text and attribute children are
		''' skipped.
		''' </summary>
		Protected Function FetchKeyValuePairs(
			 nav As XPathNavigator,
			 xpath As String
		) As Dictionary(Of String, String)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim result As Dictionary(Of String, String)
			result = New Dictionary(Of String, String)
			For Each child As XPathNavigator In parm.SelectChildren(XPathNodeType.Element)
				Dim key As String = child.Name
				' For a child that has nested elements, Value is the concatenated text of all its
				' descendants.
				Dim value As String = child.Value

				' Assigning through the indexer means duplicate names do not throw: for
				' <a>1</a><a>2</a>, the result holds a = "2".
				result(key) = value
			Next

			Return result
		End Function

		''' <summary>
		''' Checks presence first, then defers to the required overload, which selects the same node
		''' again.
		''' </summary>
		Protected Function FetchKeyValuePairs(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As Dictionary(Of String, String)
		) As Dictionary(Of String, String)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Return FetchKeyValuePairs(nav, xpath)
		End Function

		''' <summary>
		''' Any exception from SpatialReferenceId.Parse is reported as SettingFormatException
		''' carrying the raw text.
		''' </summary>
		Protected Function FetchSpatialReferenceId(
					nav As XPathNavigator,
			 xpath As String
		) As SpatialReferenceId
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Try
				Return SpatialReferenceId.Parse(parm.Value)
			Catch ex As Exception
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try
		End Function

		Protected Function FetchSpatialReferenceId(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As SpatialReferenceId
		) As SpatialReferenceId
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Try
				Return SpatialReferenceId.Parse(parm.Value)
			Catch ex As Exception
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try
		End Function

		''' <summary>
		''' Returns the node text untrimmed; an empty element gives "".
		''' </summary>
		Protected Function FetchString(
					nav As XPathNavigator,
			 xpath As String
		) As String
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Return parm.Value
		End Function

		''' <summary>
		''' Only an absent node yields the default, and an empty element still returns "".
		''' </summary>
		Protected Function FetchString(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As String
		) As String
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Return parm.Value
		End Function

		''' <summary>
		''' The name is resolved with Type.GetType, ignoring case; a name with no assembly part is
		''' found only in the calling assembly or the core library, while the
		''' "FullName,AssemblyName" form written by Put(Type) is qualified.
		''' </summary>
		Protected Function FetchType(
					nav As XPathNavigator,
			 xpath As String
		) As Type
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As Type
			' With throwOnError set to False, an unresolved name comes back as Nothing and is
			' reported below as SettingFormatException.
			value = System.Type.GetType(parm.Value, throwOnError:=False, ignoreCase:=True)
			If value Is Nothing Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		Protected Function FetchType(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As Type
		) As Type
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Dim typeName As String
			typeName = parm.Value

			Dim value As Type
			value = System.Type.GetType(typeName, throwOnError:=False, ignoreCase:=True)
			If value Is Nothing Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' TimeSpan.TryParse reads the "[-][d.]hh:mm[:ss[.fff]]" layout that Put(TimeSpan)
		''' produces; for example, 90 minutes is written as "01:30:00" and reads back unchanged.
		''' </summary>
		Protected Function FetchTimespan(
					nav As XPathNavigator,
			 xpath As String
		) As TimeSpan
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As TimeSpan
			If Not TimeSpan.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		Protected Function FetchTimespan(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As TimeSpan
		) As TimeSpan
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Dim value As TimeSpan
			If Not TimeSpan.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' Accepts 0 to 65535; "65536" or "-1" fails UInt16.TryParse.
		''' </summary>
		Protected Function FetchUInt16(
					nav As XPathNavigator,
			 xpath As String
		) As UInt16
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As UInt16
			If Not UInt16.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' The default is taken as an Integer and narrowed with CUShort only when the node is
		''' missing; a present node is parsed as in the required overload.
		''' </summary>
		Protected Function FetchUInt16(
					nav As XPathNavigator,
			 xpath As String,
			 [default] As Integer
		) As UInt16
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return CUShort([default])

			Dim value As UInt16
			If Not UInt16.TryParse(parm.Value, value) Then
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End If

			Return value
		End Function

		''' <summary>
		''' The text must suit the requested UriKind; for example, "a/b" with UriKind.Absolute
		''' raises UriFormatException and is reported as a format error.
		''' </summary>
		Protected Function FetchURI(
					nav As XPathNavigator,
			 xpath As String,
			 uriKind As System.UriKind
		) As Uri
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then
				Throw New SettingMissingException(Me, xpath)
			End If

			Dim value As Uri
			Try
				value = New Uri(parm.Value, uriKind)
			Catch ex As UriFormatException
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try

			Return value
		End Function

		''' <summary>
		''' The default is returned only for an absent node; present text is checked against uriKind
		''' as in the required overload.
		''' </summary>
		Protected Function FetchURI(
					nav As XPathNavigator,
			 xpath As String,
			 uriKind As System.UriKind,
			 [default] As Uri
		) As Uri
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(xpath)
			If parm Is Nothing Then Return [default]

			Dim value As Uri

			Try
				value = New Uri(parm.Value, uriKind)
			Catch ex As UriFormatException
				Throw New SettingFormatException(Me, xpath, parm.Value)
			End Try

			Return value
		End Function

		''' <summary>
		''' Stores the bytes as HexString's text, which FetchBytes decodes again through HexString.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As Byte()
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			' An empty element name is rejected with ArgumentNullException, just as a null one is.
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			Dim converter As HexString
			converter = New HexString(value)

			Put(nav, elementName, converter.ToString())
		End Sub

		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As DateTime
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			' Written in the "o" round-trip format that FetchDateTime requires when it parses with
			' ParseExact.
			Put(nav, elementName, value.ToString("o"))
		End Sub

		''' <summary>
		''' Replaces the whole container: the old element is deleted first so that stale keys
		''' disappear. A Nothing or empty dictionary leaves no element at all, so a later
		''' FetchKeyValuePairs with a default returns that default rather than an empty dictionary.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As Dictionary(Of String, String)
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			Dim arrayNav As XPathNavigator
			arrayNav = nav.SelectSingleNode(elementName)
			If arrayNav IsNot Nothing Then arrayNav.DeleteSelf()

			If value Is Nothing OrElse value.Count = 0 Then Return

			' AppendChildElement leaves nav where it was, so the new container is selected again;
			' since the old one was deleted, the first match is the new element.
			nav.AppendChildElement(prefix:=Nothing, localName:=elementName, namespaceUri:=Nothing, value:=Nothing)
			arrayNav = nav.SelectSingleNode(elementName)
			For Each kvp As KeyValuePair(Of String, String) In value
				' Each key becomes a child element name; a Nothing value goes through the String
				' Put, which creates no element, so that key is not stored.
				Put(arrayNav, kvp.Key, kvp.Value)
			Next
		End Sub

		''' <summary>
		''' Enum.ToString gives the member name, a comma-separated list of flag names, or the number
		''' for an undefined value, and FetchEnum's Enum.Parse accepts each of these forms.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As [Enum]
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			Put(nav, elementName, value.ToString())
		End Sub

		''' <summary>
		''' A Nothing address removes the element through the String overload instead of writing
		''' empty text.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As PhysicalAddress
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			If value Is Nothing Then
				Put(nav, elementName, DirectCast(Nothing, String))
			Else
				Put(nav, elementName, value.ToString())
			End If
		End Sub

		''' <summary>
		''' Writes the value's ToString text for FetchSpatialReferenceId to parse; Nothing deletes
		''' the element.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As SpatialReferenceId
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			If value Is Nothing Then
				Put(nav, elementName, DirectCast(Nothing, String))
			Else
				Put(nav, elementName, value.ToString())
			End If
		End Sub

		''' <summary>
		''' Nothing deletes the element; any other value is stored as its ToString text, which
		''' FetchGeography reads back with SqlGeography.Parse.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As SqlGeography
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			If value Is Nothing Then
				Put(nav, elementName, DirectCast(Nothing, String))
			Else
				Put(nav, elementName, value.ToString())
			End If
		End Sub

		''' <summary>
		''' TimeSpan.ToString uses the constant format, for example "1.02:03:04" for one day and 2 h
		''' 3 m 4 s, which FetchTimespan parses.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As TimeSpan
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			Put(nav, elementName, value.ToString())
		End Sub

		''' <summary>
		''' Nothing removes the element; otherwise the Uri's ToString text is stored.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As Uri
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			If value Is Nothing Then
				Put(nav, elementName, DirectCast(Nothing, String))
			Else
				Put(nav, elementName, value.ToString())
			End If
		End Sub

		''' <summary>
		''' This is the common writer for the other overloads. Nothing deletes the first matching
		''' element if one exists; any other value updates that element or appends a new one when
		''' none exists. An empty string is kept as an empty element, not deleted.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As String
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			Dim parm As XPathNavigator
			parm = nav.SelectSingleNode(elementName)

			If value Is Nothing Then
				If parm IsNot Nothing Then parm.DeleteSelf()
			Else
				If parm Is Nothing Then
					' The new element is appended as the last child of nav, carrying the value as
					' its text.
					nav.AppendChildElement(Nothing, elementName, Nothing, value)
				Else
					' SetValue on an element replaces all of its content, including any child
					' elements, with the single text value.
					parm.SetValue(value)
				End If
			End If
		End Sub

		''' <summary>
		''' Writes "FullName,ModuleNameWithoutExtension"; for example, type Foo.Bar in module
		''' Foo.dll is stored as "Foo.Bar,Foo", which FetchType passes to Type.GetType.
		''' </summary>
		Protected Sub Put(
			 nav As XPathNavigator,
			 elementName As String,
			 value As Type
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(elementName) Then Throw New ArgumentNullException(NameOf(elementName))

			If value Is Nothing Then
				Put(nav, elementName, DirectCast(Nothing, String))
			Else
				Put(nav, elementName, String.Format("{0},{1}", value.FullName, System.IO.Path.GetFileNameWithoutExtension(value.Module.Name)))
			End If
		End Sub

		''' <summary>
		''' Tests only whether the element exists, not whether it holds any items. Null and empty
		''' names are told apart here, as ArgumentNullException and ArgumentException respectively.
		''' </summary>
		Protected Function ListExists(
					nav As XPathNavigator,
			 listElementName As String
		) As Boolean
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(listElementName) Then Throw If(listElementName Is Nothing, New ArgumentNullException(NameOf(listElementName)), New ArgumentException("The value cannot be an empty string.", NameOf(listElementName)))

			Return nav.SelectSingleNode(listElementName) IsNot Nothing
		End Function

		''' <summary>
		''' Applies the list naming rule: a type named Camera maps to "Camera_list". Type.Name has
		''' no namespace, so two types with the same simple name share one list element.
		''' </summary>
		Protected Function ListExists(
					nav As XPathNavigator,
			 listEntryType As Type
		) As Boolean
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If listEntryType Is Nothing Then Throw New ArgumentNullException(NameOf(listEntryType))

			Return ListExists(nav, $"{listEntryType.Name}_list")
		End Function

		''' <summary>
		''' Builds one new instance of listEntryType per "&lt;Name&gt;_list/&lt;Name&gt;" element
		''' and has it Load from that element. The type needs a public parameterless constructor and
		''' must implement IPersistableSettings, or creation or the cast fails. A missing list and
		''' an empty list both give an empty array.
		''' </summary>
		Protected Function FetchList(
					nav As XPathNavigator,
			 listEntryType As Type
		) As Object()
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If listEntryType Is Nothing Then Throw New ArgumentNullException(NameOf(listEntryType))

			Dim listItemElementName As String
			listItemElementName = listEntryType.Name

			Dim listElementName As String
			listElementName = $"{listItemElementName}_list"

			Dim children As XPathNodeIterator
			children = nav.Select($"{listElementName}/{listItemElementName}")

			' XPathNodeIterator.Count counts on a clone, so the enumeration below still starts at
			' the first item.
			If children.Count = 0 Then Return New Object() {}

			' VB arrays are declared by upper bound, so 3 items give indices 0 through 2.
			Dim result(children.Count - 1) As Object
			Dim i As Integer = 0
			For Each child As XPathNavigator In children
				Dim listItem As IPersistableSettings
				listItem = CType(Activator.CreateInstance(listEntryType), IPersistableSettings)

				' Each item reads its own fields with the item element as its root navigator.
				listItem.Load(child)
				result(i) = listItem
				i += 1
			Next

			Return result
		End Function

		''' <summary>
		''' Ensures the container exists, removes every existing child named listItemElementName
		''' while keeping any other children, then appends one element per value in array order.
		''' IPersistableSettings values write themselves into their element; any other value is
		''' stored as CStr text.
		''' </summary>
		Protected Sub PutList(
			 nav As XPathNavigator,
			 listItemElementName As String,
			 listElementName As String,
			 values As Object()
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(listItemElementName) Then Throw New ArgumentNullException(NameOf(listItemElementName))
			If String.IsNullOrEmpty(listElementName) Then Throw New ArgumentNullException(NameOf(listElementName))

			Dim listContainer As XPathNavigator
			listContainer = nav.SelectSingleNode(listElementName)
			If listContainer Is Nothing Then
				nav.AppendChildElement(Nothing, listElementName, Nothing, Nothing)
				listContainer = nav.SelectSingleNode(listElementName)
			End If

			Dim existingItem As XPathNavigator
			existingItem = listContainer.SelectSingleNode(listItemElementName)
			' Each DeleteSelf removes only the first match, so the container is searched again
			' after every deletion; three old items take three deletions and four selections.
			Do While existingItem IsNot Nothing
				existingItem.DeleteSelf()
				existingItem = listContainer.SelectSingleNode(listItemElementName)
			Loop

			Dim parmWithListItemElementName As String
			' Because AppendChildElement does not move listContainer, "[last()]" is used to reach
			' the element just appended; after two appends it selects the second.
			parmWithListItemElementName = $"{listItemElementName}[last()]"
			For Each value As Object In values
				listContainer.AppendChildElement(Nothing, listItemElementName, Nothing, Nothing)
				Dim parm As XPathNavigator
				parm = listContainer.SelectSingleNode(parmWithListItemElementName)

				If TypeOf value Is IPersistableSettings Then
					CType(value, IPersistableSettings).Persist(parm)
				Else
					parm.SetValue(CStr(value))
				End If
			Next
		End Sub

		''' <summary>
		''' Uses the same "&lt;Name&gt;_list"/"&lt;Name&gt;" naming as FetchList and ListExists, so
		''' a list written here reads back with the same type.
		''' </summary>
		Protected Sub PutList(
			 nav As XPathNavigator,
			 listEntryType As Type,
			 values As Object()
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If listEntryType Is Nothing Then Throw New ArgumentNullException(NameOf(listEntryType))

			Dim listItemElementName As String = listEntryType.Name
			Dim listElementName As String = $"{listItemElementName}_list"

			PutList(nav, listItemElementName, listElementName, values)
		End Sub


		''' <summary>
		''' Deletes the container together with all its items; a missing list is a no-op.
		''' </summary>
		Protected Sub DeleteList(
			 nav As XPathNavigator,
			 listElementName As String
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If String.IsNullOrEmpty(listElementName) Then Throw If(listElementName Is Nothing, New ArgumentNullException(NameOf(listElementName)), New ArgumentException("The value cannot be an empty string.", NameOf(listElementName)))

			Dim list As XPathNavigator = nav.SelectSingleNode(listElementName)
			If list IsNot Nothing Then list.DeleteSelf()

		End Sub

		''' <summary>
		''' Deletes the list that the given type's naming rule points to.
		''' </summary>
		Protected Sub DeleteList(
			 nav As XPathNavigator,
			 listEntryType As Type
		)
			If nav Is Nothing Then Throw New ArgumentNullException(NameOf(nav))
			If listEntryType Is Nothing Then Throw New ArgumentNullException(NameOf(listEntryType))

			DeleteList(nav, $"{listEntryType.Name}_list")
		End Sub

		''' <summary>
		''' Both bounds are inclusive: with min 1 and max 5, the value 5 passes and 6 throws, and
		''' the allowed range is reported as "1..5".
		''' </summary>
		Protected Sub ValidateBetween(
			 xpath As String,
			 value As Integer,
			 min As Integer,
			 max As Integer
		)
			If value < min OrElse value > max Then
				Throw New SettingOutOfRangeException(Me, xpath, CStr(value), $"{min}..{max}")
			End If
		End Sub

		''' <summary>
		''' Unsigned form of the same inclusive check.
		''' </summary>
		Protected Sub ValidateBetween(
			 xpath As String,
			 value As UInteger,
			 min As UInteger,
			 max As UInteger
		)
			If value < min OrElse value > max Then
				Throw New SettingOutOfRangeException(Me, xpath, CStr(value), $"{min}..{max}")
			End If
		End Sub

		''' <summary>
		''' Under Option Compare Binary the &lt; and &gt; operators compare character codes, so "B"
		''' sorts before "a" and "10" lies between "1" and "2".
		''' </summary>
		Protected Sub ValidateBetween(
					xpath As String,
			 value As String,
			 min As String,
			 max As String
		)
			If value < min OrElse value > max Then
				Throw New SettingOutOfRangeException(Me, xpath, value, $"{min}..{max}")
			End If
		End Sub

		''' <summary>
		''' Inclusive TimeSpan bounds; the range text uses the default format, for example
		''' "00:00:01..00:01:00".
		''' </summary>
		Protected Sub ValidateBetween(
			 xpath As String,
			 value As TimeSpan,
			 min As TimeSpan,
			 max As TimeSpan
		)
			If value < min OrElse value > max Then
				Throw New SettingOutOfRangeException(Me, xpath, value.ToString(), $"{min}..{max}")
			End If
		End Sub

	End Class
End Namespace
