Option Explicit On
''' <summary>
''' Settings for one database: connection, target table, the [FieldsNames] column that holds its
''' CSV header names, and CSV parsing options.
''' </summary>
Public Class clsDatabase

  Public cnID As Long
  Public cbEnabled As Boolean
  Public csConnectionString As String
  Public csName As String

  'csv importer settings
  Public csDestinationTable As String
  Public csFieldsColumn As String
  Public csSource As String
  Public csSeparator As String
  Public csValueBoundary As String
  Public cbConcatShortLines As String

  'fields settings
  Public coFields As colPBFields

End Class
