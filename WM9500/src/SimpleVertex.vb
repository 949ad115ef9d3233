' Per-vertex data laid out sequentially: two four-float vectors, original position then normal,
' for a GPU buffer.
Imports Microsoft.WindowsAPICodePack.DirectX.Direct3D
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential)> _
Public Structure SimpleVertex
    <MarshalAs(UnmanagedType.Struct)> Public vPosOrg As Vector4F
    <MarshalAs(UnmanagedType.Struct)> Public vNormal As Vector4F
End Structure
