' Holds one phrase entry as five read-write string properties, each a plain wrapper over its own
' private field with no validation or change notification.
Imports System
Imports System.IO.IsolatedStorage
Imports System.Runtime.Serialization.Json
Imports System.Windows
Imports System.Windows.Controls
Imports Coding4Fun.Phone.Controls
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Net.NetworkInformation
Imports Microsoft.Phone.Tasks

Public Class Phrase
	Public Property Eng() As String
		Get
			Return m_Eng
		End Get
		Set(value As String)
			m_Eng = value
		End Set
	End Property
	Private m_Eng As String
	Public Property Phonetic() As String
		Get
			Return m_Phonetic
		End Get
		Set(value As String)
			m_Phonetic = value
		End Set
	End Property
	Private m_Phonetic As String
	Public Property Defi() As String
		Get
			Return m_Defi
		End Get
		Set(value As String)
			m_Defi = value
		End Set
	End Property
	Private m_Defi As String
	''' <summary>
	''' The record date is kept as text, so no date parsing or format check happens when it is set.
	''' </summary>
	Public Property RecordDate() As String
		Get
			Return m_RecordDate
		End Get
		Set(value As String)
			m_RecordDate = value
		End Set
	End Property
	Private m_RecordDate As String
    ''' <summary>
    ''' Like the other members, the audio tag accepts any string, including Nothing, without change.
    ''' </summary>
    Public Property AudioTag() As String
		Get
			Return m_AudioTag
		End Get
		Set(value As String)
			m_AudioTag = value
		End Set
	End Property
	Private m_AudioTag As String
	' End of data
End Class
