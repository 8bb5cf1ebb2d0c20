Option Strict On
Option Explicit On

''' <summary>
''' One cached custom icon. It holds the primary signature it was created with, a secondary
''' signature read back from the saved file, and a hex "clean" signature used to name that file.
''' </summary>
Friend Class clsCustomIcon

#Region "Class member variables"


  'The index of this cache item in my parent's cache
  Private i__Index As Integer

  'The path of this custom icon on the disk
  Private s__Path As String = ""

  'The primary signature of this custom icon
  Private s__PrimarySig As String = ""

  'The secondary signature of this custom icon
  Private s__SecondarySig As String = ""

  'The "clean" signature of this custom icon, formatted for display and
  'machine-readable
  Private s__CleanSig As String = ""

#End Region 'Class member variables

#Region "Class constants"

  'Template for the path to my custom icon
  Private Const T_CustomPath As String = "%1%Icon-%2%.png"

  'The graphic type of my custom icon
  Private Const E_GraphicType As Mindjet.MindManager.Interop.MmGraphicType = _
                             Mindjet.MindManager.Interop.MmGraphicType.mmGraphicTypePng

#End Region 'Class constants

#Region "Creation and destruction"

  '
  ' Represents a Custom Icon in my custom Icons cache. This class maintains
  ' all the data required to identity and process my custom icon.
  '
  Friend Sub New(ByVal i_Index As Integer, _
                 ByVal s_PrimarySig As String, _
                 ByVal m_Topic As Mindjet.MindManager.Interop.Topic)

    MyBase.New()

    i__Index = i_Index                'Index in my parent's cache
    ' Must be set before Update, because CleanSig and GetCustomIcon both read the primary
    ' signature.
    s__PrimarySig = s_PrimarySig      'Primary signature

    'Create a representation of that custom icon on the disk
    Update(m_Topic)

  End Sub 'New

  '
  ' Creates a representation of that custom icon specified by its primary
  ' signature.
  ' I need to do this when the icon is first loaded, since Export and 
  ' ExportEx can only access (export) signed icons on the applicative tree,
  ' and I want to ensure that all icons I deal with are signed.

  '
  Friend Sub Update(ByVal m_Topic As Mindjet.MindManager.Interop.Topic)


    'Create the icon on demand only
    If Not m_Topic Is Nothing AndAlso s__Path.Length = 0 Then

      ' Any failure below resets the path, so IsLoaded stays False and the next Update with a
      ' topic tries again.
      Try

        'Create this custom icon on the disk
        'Note: I use my CleanSig property for the root file name 
        ' to ensure it does not cause a subfolder to be created if the sig 
        ' contains a slash
        s__Path = f_Format(T_CustomPath, _
                           System.IO.Path.GetTempPath(), _
                           CleanSig)

        'Create it if needed
        If Not System.IO.File.Exists(s__Path) Then m_Topic.Icons.GetCustomIcon(s__PrimarySig).Save(s__Path, E_GraphicType)

        'Get the secondary signature, which we need to invoke many icon-related
        'utility functions
        If s__SecondarySig.Length = 0 Then

          'Get it from the Utilities Object Model
          s__SecondarySig = Utilities.m_MindManager.Utilities.GetCustomIconSignature(s__Path)

        End If 'Need to initialise secondary sig?

      Catch ex As Exception

        'No need to worry here. We'll be back here to retry
        p_HandleError("In clsCustomIcons.Update()", _
                      "s__CustomPath=" & s__Path, _
                      ex)
        ' An empty path is the retry condition tested at the top of Update.
        s__Path = ""

      End Try 'Invoke Icon Object Model to save icon

    End If 'Create the icon on demand only

  End Sub 'Update

#End Region 'Creation and destruction

#Region "Access to class" 'properties


  ' Returns True if the custom icon is loaded
  '

  Friend ReadOnly Property IsLoaded() As Boolean

    Get

      'I consider that the icon is loaded if a path could be established
      'for it
      Return (s__Path.Length > 0)

    End Get

  End Property 'IsLoaded


  ' Returns my primary signature
  '

  Friend ReadOnly Property PrimarySig() As String

    Get

      'Simply return my value
      Return s__PrimarySig

    End Get

  End Property 'PrimarySig


  ' Returns my secondary signature
  '

  Friend ReadOnly Property SecondarySig() As String

    Get

      'Simply return my value
      Return s__SecondarySig

    End Get

  End Property 'SecondarySig


  ' Returns my clean signature, formatted for display, or for INI file use.
  '

  Friend ReadOnly Property CleanSig() As String

    Get

      'Check if this is the first time we try to get the clean signature
      If s__CleanSig.Length = 0 Then

        'Load up my clean signature by converting my primary 
        'signature from binary to hex

        Dim b_Byte(64) As Byte    'Array to receive bytes out of binary
        ' Filled by Base64ToBinary and read below as the number of decoded bytes. b_Byte(64) has
        ' room for 65.
        Dim i_Byte As Integer     'Index of the byte to convert to hex

        Try

          ' If this throws, the Catch falls back to the raw primary signature with directory
          ' separators removed, so it still cannot create a subfolder.
          Utilities.m_MindManager.Utilities.Base64ToBinary(b_Byte, i_Byte, s__PrimarySig)

          ' Bytes are emitted from the last to the first, each padded to two digits but the first.
          ' For bytes 0A,00,1F with a count of 3, the result is "1F" then "1F00" then "1F000A".
          ' Zero bytes are skipped only until the first digit is written, and never at index 0.
          Do While i_Byte > 0

            'Calculate the index of the byte to output (one based on the previous count)
            'and decrement my counter
            i_Byte = i_Byte - 1

            'Only skip null bytes in the beginning of the sig
            'Some INI/other parsers will have problems with sigs starting with "0"
            If Not s__CleanSig.Length > 0 And b_Byte(i_Byte) = 0 And i_Byte > 0 Then Continue Do

            'Convert this byte to hex and add it to the string buffer
            s__CleanSig = s__CleanSig & Hex(b_Byte(i_Byte)).PadLeft(If(s__CleanSig.Length > 0, 2, 1), "0"c)

          Loop

        Catch ex As Exception

          'Should never go there
          'Try using the primary sig as is
          s__CleanSig = s__PrimarySig.Replace(System.IO.Path.DirectorySeparatorChar, "").Replace(System.IO.Path.AltDirectorySeparatorChar, "")

        End Try 'Convert signature using the Utilities Object Model

      End If 'Check if this is the first time we tried to get the clean signature

      'Return the clean sig to the caller
      Return s__CleanSig

    End Get

  End Property 'CleanSig

  ' Returns the path to my custom icon on the disk

  Friend ReadOnly Property Path() As String

    Get

      'Simply return my value
      Return (s__Path)

    End Get

  End Property 'Path

#End Region 'Access to class properties

#Region "Diagnostics"


  '
  ' Returns a string with a dump of my state and configuration
  '
  ' Argument:
  '
  ' s_Prefix     Prefix to add to the first line and following lines
  '

  Friend Function Dump(ByVal s_Prefix As String) As String

    'Build the resulting string
    Return (f_Format("%1%Custom Icon%n%" & _
                     "%1% PrimarySig=<%2%>%n%" & _
                     "%1% SecondarySig=<%3%>%n%" & _
                     "%1% CleanSig=<%4%>%n%" & _
                     "%1% Path=<%5%>", s_Prefix, s__PrimarySig, s__SecondarySig, s__CleanSig, s__Path))

  End Function 'Dump
#End Region 'Diagnostics

#Region "Destruction"

  'The structure does not need to do something
  Friend Sub Destroy()
  End Sub 'Destroy

#End Region 'Destruction

End Class 'clsCustomIcon
