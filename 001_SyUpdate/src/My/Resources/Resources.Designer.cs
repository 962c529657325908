namespace Sy.Update.My.Resources
{
    /// <summary>
    ///   通过其他类将这个强类型资源类用于查找本地化的字符串等。
    /// </summary>
    // 此类是由 StronglyTypedResourceBuilder
    // 类通过类似于 ResGen 或 Visual Studio 的工具自动生成的。
    // 若要添加或移除成员，请编辑 .ResX 文件，然后重新运行 ResGen
    // (以 /str 作为命令选项)，或重新生成 VS 项目。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    internal sealed class Resources
    {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Sy.Update.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        /// <summary>
        ///   使用此强类型资源类，为所有资源查找
        ///   重写当前线程的 CurrentUICulture 属性。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Common_dll
        {
            get
            {
                object obj = ResourceManager.GetObject("Common.dll", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Common_pdb
        {
            get
            {
                object obj = ResourceManager.GetObject("Common.pdb", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Common_xml
        {
            get
            {
                object obj = ResourceManager.GetObject("Common.xml", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Jumper_exe
        {
            get
            {
                object obj = ResourceManager.GetObject("Jumper.exe", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Jumper_exe_config
        {
            get
            {
                object obj = ResourceManager.GetObject("Jumper.exe.config", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Jumper_pdb
        {
            get
            {
                object obj = ResourceManager.GetObject("Jumper.pdb", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Jumper_xml
        {
            get
            {
                object obj = ResourceManager.GetObject("Jumper.xml", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Sy_Data_dll
        {
            get
            {
                object obj = ResourceManager.GetObject("Sy.Data.dll", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Sy_Data_pdb
        {
            get
            {
                object obj = ResourceManager.GetObject("Sy.Data.pdb", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Sy_Data_xml
        {
            get
            {
                object obj = ResourceManager.GetObject("Sy.Data.xml", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Sy_UI_dll
        {
            get
            {
                object obj = ResourceManager.GetObject("Sy.UI.dll", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Sy_UI_pdb
        {
            get
            {
                object obj = ResourceManager.GetObject("Sy.UI.pdb", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Sy_UI_xml
        {
            get
            {
                object obj = ResourceManager.GetObject("Sy.UI.xml", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] SyLib_dll
        {
            get
            {
                object obj = ResourceManager.GetObject("SyLib.dll", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] SyLib_pdb
        {
            get
            {
                object obj = ResourceManager.GetObject("SyLib.pdb", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] SyLib_xml
        {
            get
            {
                object obj = ResourceManager.GetObject("SyLib.xml", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Update_exe
        {
            get
            {
                object obj = ResourceManager.GetObject("Update.exe", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Update_exe_config
        {
            get
            {
                object obj = ResourceManager.GetObject("Update.exe.config", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Update_pdb
        {
            get
            {
                object obj = ResourceManager.GetObject("Update.pdb", resourceCulture);
                return ((byte[])(obj));
            }
        }

        /// <summary>
        ///   查找 System.Byte[] 类型的本地化资源。
        /// </summary>
        internal static byte[] Update_xml
        {
            get
            {
                object obj = ResourceManager.GetObject("Update.xml", resourceCulture);
                return ((byte[])(obj));
            }
        }
    }
}
