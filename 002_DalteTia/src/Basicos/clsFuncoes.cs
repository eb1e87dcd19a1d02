/*
 * Helpers for a SAT fiscal-device integration. LoadResource picks the embedded resources for one
 * manufacturer and bitness and passes each to EmbeddedAssembly.Load. That method copies the bytes
 * next to the running assembly unless a file of that name is already there. ObtemFabricanteSAT
 * maps the local manufacturer enum to the Unimake.SAT one. The rest are stateless helpers with no
 * shared state: Base64 over UTF-8, digit extraction built on IsNumeric, recursive folder emptying,
 * and extension methods that read enum Description attributes or parse an object's ToString into a
 * number.
 */
using DalteTia.Classes;
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using Unimake.SAT.Enuns;
using System.Text;

namespace DalteTia.Basicos
{
    /// <summary>
    /// Static helpers for the fiscal integration; every method here throws on a null argument
    /// instead of treating it as empty, except IsNumeric, which gives false for null.
    /// </summary>
    internal class clsFuncoes
    {
        //Procedimento utilizado para carregar as dlls necessarias para cada integrador
        public static void LoadResource(IxledorFabricante fabricante, bool is64bits)
        {
            var assembly = Assembly.GetExecutingAssembly();

            // MONTA O CAMINHO DO RECURSO A SER CARREGADO
            string resourcePath = null;
            string[] resourceNames = assembly.GetManifestResourceNames();
            // With no embedded resources at all it returns quietly. A prefix that matches nothing
            // also loads nothing and raises no error.
            if (resourceNames.GetLength(0) <= 0)
            {
                return;
            }

            // Uses the enum name, not its description, e.g. "DalteTia.Resources.ELGIN_II._64bits";
            // the "._" keeps ELGIN from matching ELGIN_II resources.
            resourcePath = "DalteTia.Resources." + fabricante.ToString() + "._" + (is64bits ? "64bits" : "32bits");

            //verifica se algum dos recursos possui em seu nome a string resourcePath
            foreach (var resource in resourceNames.Where(d => d.StartsWith(resourcePath)))
            {
                // Drops the prefix plus the dot after it, so
                // "DalteTia.Resources.TANCA._32bits.x.dll" gives "x.dll".
                var fileName = resource.Substring(resourcePath.Length + 1);
                // Load gives false only when the resource stream can't be opened, so this throw
                // covers that case alone.
                if (!EmbeddedAssembly.Load(assembly, resource, fileName))
                    throw new Exception("Falha ao extrair as DLLs do IxledorSat marca " + fabricante.ToString() + ".");
            }
        }

        //Recupera o código correspondente ao Fabricante no componente Unimake.SAT
        public static Fabricante ObtemFabricanteSAT(IxledorFabricante ixledorFabricante)
        {
            // GER_SAT and MFE have no case here and reach the default, which throws
            // NotSupportedException.
            switch (ixledorFabricante)
            {
                case IxledorFabricante.TANCA:
                    return Fabricante.Tanca;
                case IxledorFabricante.DARUMA:
                    return Fabricante.Daruma;
                case IxledorFabricante.BEMATECH:
                    return Fabricante.Bematech;
                case IxledorFabricante.DIMEP:
                    return Fabricante.Dimep;
                case IxledorFabricante.ELGIN:
                    return Fabricante.Elgin;
                case IxledorFabricante.ELGIN_II:
                    return Fabricante.ElginII;
                case IxledorFabricante.EMULADOR:
                    return Fabricante.Emulador;
                case IxledorFabricante.NITERE:
                    return Fabricante.Nitere;
                case IxledorFabricante.SWEDA:
                    return Fabricante.Sweda;
                case IxledorFabricante.EPSON:
                    return Fabricante.Epson;
                case IxledorFabricante.ELGIN_SMART:
                    return Fabricante.ElginSmart;
                case IxledorFabricante.KRYPTUS:
                    return Fabricante.Kriptus;
                case IxledorFabricante.CONTROL_ID:
                    return Fabricante.ControlId;
                default:
                    throw new NotSupportedException();
            }
        }

        //função para Encode
        public static string Base64Encode(string plainText)
        {
            var plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText);
            return System.Convert.ToBase64String(plainTextBytes);
        }

        //função para Decode
        public static string Base64Decode(string base64EncodedData)
        {
            // An empty string is answered directly. Any other text must be valid Base64, or
            // FromBase64String throws FormatException.
            if (base64EncodedData == "")
                return "";

            var base64EncodedBytes = System.Convert.FromBase64String(base64EncodedData);
            return System.Text.Encoding.UTF8.GetString(base64EncodedBytes);
        }

        //retorna apenas os caracteres numerico de uma string
        public static string LimpaNumeros(string strText)
        {
            int i;
            string retorno = string.Empty;
            string single;
            // Tests one character at a time and keeps those that parse as a number, so "(85)
            // 3333-4444" gives "8533334444". Because the string is rebuilt on each append, cost
            // grows with length squared.
            for (i = 0; i < strText.Length; i++)
            {
                single = strText.Substring(i, 1);
                if (IsNumeric(single))
                {
                    retorno += single;
                }
            }

            return retorno;
        }

        //verifica se caracter é numerico
        public static bool IsNumeric(object objeto)
        {
            // Null becomes the text "False", which doesn't parse, so the result is false. Parsing
            // uses the current culture.
            if (objeto == null) objeto = false;
            return double.TryParse(objeto.ToString(), out _);
        }

        //exclui o conteúdo da pasta recebida como parametro
        public static void DeletaArquivosMFe(string FolderName)
        {
            try
            {
                DirectoryInfo Dir = new DirectoryInfo(FolderName);
                // Files are removed first, then each subfolder is emptied recursively and deleted.
                // The folder named by FolderName itself is kept.
                foreach (FileInfo file in Dir.GetFiles())
                {
                    file.Delete();
                }

                foreach (DirectoryInfo subDirectory in Dir.GetDirectories())
                {
                    DeletaArquivosMFe(subDirectory.FullName);
                    subDirectory.Delete();
                }
            }
            catch (Exception ex)
            { throw new Exception("Ocorreu um erro ao limpar a pasta do integrador. \nErro: " + ex.Message); }
        }
    }

    static class EmbeddedAssembly
    {
        //Procedimento responsável por carregar o conteúdo do recurso
        //Caso o mesmo já não exista na pasta alvo do executavel
        public static bool Load(Assembly currentAssembly, string embeddedResource, string fileName)
        {
            byte[] ba;

            using (var stream = currentAssembly.GetManifestResourceStream(embeddedResource))
            {
                if (stream == null)
                {
                    return false;
                }

                // The whole resource is held in memory. The length is cast to int, so resources of
                // 2 GB or more can't be held.
                ba = new byte[(int)stream.Length];
                stream.Read(ba, 0, (int)stream.Length);
            }

            bool fileExists = false;
            string fullLocationPath = string.Empty;

            using (var sha1 = new SHA1CryptoServiceProvider())
            {
                BitConverter.ToString(sha1.ComputeHash(ba)).Replace("-", string.Empty);

                string managedFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                // The target is the folder of the executing assembly, not the process working
                // directory.
                fullLocationPath = Path.Combine(managedFolder, fileName);

                fileExists = File.Exists(fullLocationPath);
            }

            // An existing file with this name is kept as is, and its content isn't compared with
            // the resource.
            if (fileExists == false)
            {
                new FileInfo(fullLocationPath).Directory.Create();
                try
                { File.WriteAllBytes(fullLocationPath, ba); }
                catch (IOException)
                {  }
            }

            // True is returned even when the write above threw IOException and nothing was
            // written.
            return true;
        }
    }

    public static class ExtensionMethods
    {
        //Método utilizado para obter a descrição que está na propriedade Descrption do enum passado
        public static string GetDescription(this Enum value)
        {
            var type = value.GetType();
            // GetName gives null for a number with no named member, e.g. (IxledorFabricante)99, so
            // the result is then "".
            var name = Enum.GetName(type, value);
            if (name != null)
            {
                var field = type.GetField(name);
                if (field != default)
                {
                    if (Attribute.GetCustomAttribute(field,
                        typeof(DescriptionAttribute)) is DescriptionAttribute attr)
                    {
                        return attr.Description;
                    }
                }
            }
            // Also reached when the member has no DescriptionAttribute.
            return "";
        }

        public static int ToInt32(this object objeto)
        {
            int retorno;
            // Calling these on null throws at ToString. Text that doesn't parse gives 0, e.g.
            // "12.5".ToInt32() is 0.
            return int.TryParse(objeto.ToString(), out retorno) ? retorno : 0;
        }

        public static long ToLong(this object objeto)
        {
            long retorno;
            return long.TryParse(objeto.ToString(), out retorno) ? retorno : 0;
        }

        public static float ToFloat(this object objeto)
        {
            float retorno;
            // Float, double and decimal parse with the current culture and allow group separators.
            // Where "." is the group separator, "12.5" becomes 125.
            return float.TryParse(objeto.ToString(), out retorno) ? retorno : 0;
        }

        public static double ToDouble(this object objeto)
        {
            double retorno;
            return double.TryParse(objeto.ToString(), out retorno) ? retorno : 0;
        }

        public static decimal ToDecimal(this object objeto)
        {
            decimal retorno;
            return decimal.TryParse(objeto.ToString(), out retorno) ? retorno : 0;
        }
    }
}
