Imports System.Drawing.Printing
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Der Formatierer, mit dem der Druckdialog seine Vorlagen (WPImage.PrinterDoc) und die zuletzt benutzten
''' Drucker- und Seiteneinstellungen schreibt und liest. Die Druckereinstellungen werden mit ihren Werten
''' geschrieben (Drucker, Kopien, Sortieren, Duplex, Seitenbereich) und beim Lesen für den Drucker neu
''' angelegt: Mono hält in PrinterSettings Felder, die sich nicht serialisieren lassen (die Listen der
''' Papiergrößen, Papierquellen und Auflösungen und den Druckdienst).
''' </summary>
Partial Public Class frmPrint

    Private Shared Function NewFormatter() As BinaryFormatter
        Dim Selector As New SurrogateSelector()
        Selector.AddSurrogate(GetType(PrinterSettings), New StreamingContext(StreamingContextStates.All), New PrinterSettingsSurrogate())
        Return New BinaryFormatter() With {.SurrogateSelector = Selector}
    End Function

    Private NotInheritable Class PrinterSettingsSurrogate
        Implements ISerializationSurrogate

        Public Sub GetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializationSurrogate.GetObjectData
            With DirectCast(obj, PrinterSettings)
                info.AddValue("PrinterName", .PrinterName)
                info.AddValue("Copies", .Copies)
                info.AddValue("Collate", .Collate)
                info.AddValue("Duplex", CInt(.Duplex))
                info.AddValue("FromPage", .FromPage)
                info.AddValue("ToPage", .ToPage)
                info.AddValue("PrintRange", CInt(.PrintRange))
            End With
        End Sub

        Public Function SetObjectData(ByVal obj As Object, ByVal info As SerializationInfo, ByVal context As StreamingContext, ByVal selector As ISurrogateSelector) As Object Implements ISerializationSurrogate.SetObjectData
            ' Das Objekt ist noch leer: erst der Konstruktor legt es für den Standarddrucker an.
            GetType(PrinterSettings).GetConstructor(Type.EmptyTypes).Invoke(obj, Nothing)
            With DirectCast(obj, PrinterSettings)
                .PrinterName = info.GetString("PrinterName")
                .Copies = info.GetInt16("Copies")
                .Collate = info.GetBoolean("Collate")
                .Duplex = CType(info.GetInt32("Duplex"), Duplex)
                .FromPage = info.GetInt32("FromPage")
                .ToPage = info.GetInt32("ToPage")
                .PrintRange = CType(info.GetInt32("PrintRange"), PrintRange)
            End With
            Return obj
        End Function
    End Class

End Class
