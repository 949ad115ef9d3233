' Per-instance data laid out sequentially: two four-float vectors, position/size then colour, for
' a GPU buffer.
Imports Microsoft.WindowsAPICodePack.DirectX.Direct3D
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential)> _
Public Structure SimpleInstance
    <MarshalAs(UnmanagedType.Struct)> Public iPosSize As Vector4F
    <MarshalAs(UnmanagedType.Struct)> Public iColor As Vector4F
End Structure
