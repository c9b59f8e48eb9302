' Stand-in for VCProjectWCEPlatformLibrary.VCCLWCEARMCompilerTool, the C/C++ compiler tool of a
' Windows CE (ARM) project configuration, with the include paths MultiLang reads.
Namespace VCProjectWCEPlatformLibrary

    Public Interface VCCLWCEARMCompilerTool
        ''' <summary>All include directories the compiler searches, separated by semicolons.</summary>
        ReadOnly Property FullIncludePath As String
        ''' <summary>The project's own additional include directories, separated by semicolons.</summary>
        Property AdditionalIncludeDirectories As String
    End Interface

End Namespace
