Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports System.Text

Module ModUtilities

    ''' <summary>
    ''' Value, or DefaultValue when Value is DBNull or Nothing.
    ''' </summary>
    Public Function PDBNull(Value As Object, DefaultValue As Object) As Object
        If IsNothing(Value) OrElse IsDBNull(Value) Then Return DefaultValue
        Return Value
    End Function

    ''' <summary>
    ''' Value, or DefaultValue when Value is Nothing, DBNull, "" or zero.
    ''' </summary>
    Public Function PNZ(Value As Object, DefaultValue As Object) As Object
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse CStr(Value) = "" Then Return DefaultValue
        If IsNumeric(Value) AndAlso CDbl(Value) = 0 Then Return DefaultValue
        Return Value
    End Function

    ''' <summary>
    ''' Reads a per-user setting of this program.
    ''' </summary>
    Public Function GetKey(Key As String, DefaultValue As Object) As String
        Return GetSetting(AppName, "Settings", Key, CStr(DefaultValue))
    End Function

    Public Sub SetKey(Key As String, Value As Object)
        SaveSetting(AppName, "Settings", Key, CStr(Value))
    End Sub

    ''' <summary>
    ''' The image drawn over BackColor, so its transparent edges take the colour behind it.
    ''' </summary>
    Public Function BlendImage(Image As Image, BackColor As Color) As Bitmap
        Dim Result As New Bitmap(Image.Width, Image.Height)
        Using Graphics As Graphics = Graphics.FromImage(Result)
            Graphics.Clear(BackColor)
            Graphics.DrawImage(Image, 0, 0, Image.Width, Image.Height)
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' The image less Border pixels on every side, in grey when Grey is set, with its alpha scaled
    ''' by Opacity.
    ''' </summary>
    Public Function GreyscaleImage(Image As Image, Grey As Boolean, Opacity As Decimal, Border As Integer) As Bitmap
        Dim Result As New Bitmap(Image.Width - 2 * Border, Image.Height - 2 * Border)
        Dim Matrix As New ColorMatrix
        If Grey Then
            Matrix = New ColorMatrix(New Single()() {
                New Single() {0.3, 0.3, 0.3, 0, 0},
                New Single() {0.59, 0.59, 0.59, 0, 0},
                New Single() {0.11, 0.11, 0.11, 0, 0},
                New Single() {0, 0, 0, 1, 0},
                New Single() {0, 0, 0, 0, 1}})
        End If
        Matrix.Matrix33 = Opacity
        Dim Attributes As New ImageAttributes
        Attributes.SetColorMatrix(Matrix)
        Using Graphics As Graphics = Graphics.FromImage(Result)
            Graphics.DrawImage(Image, New Rectangle(0, 0, Result.Width, Result.Height), Border, Border, Result.Width, Result.Height, GraphicsUnit.Pixel, Attributes)
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' Cuts the given number of pixels off each edge.
    ''' </summary>
    Public Function TrimImage(Image As Image, Left As Integer, Top As Integer, Right As Integer, Bottom As Integer) As Bitmap
        Return PadImage(Image, -Left, -Top, -Right, -Bottom)
    End Function

    ''' <summary>
    ''' Adds a transparent border of the given widths.
    ''' </summary>
    Public Function PadImage(Image As Image, Left As Integer, Top As Integer, Right As Integer, Bottom As Integer) As Bitmap
        Dim Result As New Bitmap(Image.Width + Left + Right, Image.Height + Top + Bottom)
        Using Graphics As Graphics = Graphics.FromImage(Result)
            Graphics.DrawImage(Image, Left, Top, Image.Width, Image.Height)
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' Scales the image to Size; with KeepAspect it is scaled evenly and centred.
    ''' </summary>
    Public Function ResizeImage(Image As Image, Size As Size, KeepAspect As Boolean) As Bitmap
        Dim Width As Integer = Size.Width
        Dim Height As Integer = Size.Height
        If KeepAspect Then
            Dim Scale As Double = Math.Min(Size.Width / Image.Width, Size.Height / Image.Height)
            Width = Image.Width * Scale
            Height = Image.Height * Scale
        End If
        Dim Result As New Bitmap(Size.Width, Size.Height)
        Using Graphics As Graphics = Graphics.FromImage(Result)
            Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            Graphics.DrawImage(Image, (Size.Width - Width) \ 2, (Size.Height - Height) \ 2, Width, Height)
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' Hex digest of the text's UTF-8 bytes, as stored in tblPeople.Password.
    ''' </summary>
    Public Function SHA256(Text As String) As String
        Using Hash As HashAlgorithm = System.Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(Hash.ComputeHash(Encoding.UTF8.GetBytes(Text))).Replace("-", "").ToLower()
        End Using
    End Function

    ''' <summary>
    ''' Encrypts a setting for the current user; GetDecrypted reverses it.
    ''' </summary>
    Public Function GetEncrypted(Text As String) As String
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(Text), Nothing, DataProtectionScope.CurrentUser))
    End Function

    Public Function GetDecrypted(Text As String) As String
        If Text = "" Then Return ""
        Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(Text), Nothing, DataProtectionScope.CurrentUser))
    End Function

End Module
