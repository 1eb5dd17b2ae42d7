/*
 * Factory methods that return Predicate<T> closures over their arguments, for methods that take a
 * Predicate<T>, such as List<T>.FindAll or RemoveAll, to filter languages, elements and model
 * files. Most element tests cast IElement to IType and return false for anything else. Several
 * model-file tests return false for a null entry instead of throwing. String comparisons differ
 * between predicates: some ignore case with the invariant culture and others use exact equality,
 * so protocol and name matches are not interchangeable.
 */
namespace TORVATRA.Driver.Common
{
    using System;
    using System.Collections.Generic;

    using TORVATRA.Driver.Abstract;
    using TORVATRA.Driver.Interface;

    public static class Predicates
    {
        /// <summary>
        /// Checks whether a language has the given name.
        /// </summary>
        /// <param name="language">The name of language.</param>
        /// <returns>Return true is the selecetd model has avalibele language.</returns>
        public static Predicate<ILanguage> HasAvalibleLanguage(string language)
        {
            // An empty or null language makes every element fail; otherwise the element name is
            // compared ignoring case.
            return element =>
            {
                if (string.IsNullOrEmpty(language))
                {
                    return false;
                }

                if (element.Name.Equals(language, StringComparison.InvariantCultureIgnoreCase))
                {
                    return true;
                }

                return false;
            };
        }

        public static Predicate<IElement> ElementIsSelected(bool selected)
        {
            return element =>
            {
                if (element.Selected == selected)
                {
                    return true;
                }

                return false;
            };
        }

        public static Predicate<IElement> ElementProtocol(string protocol)
        {
            return element =>
            {
                // Elements that are not IType never match, and the protocol comparison ignores
                // case.
                var elementTmp = element as IType;
                return elementTmp != null && elementTmp.Protocol.Equals(protocol, StringComparison.InvariantCultureIgnoreCase);
            };
        }

        public static Predicate<IElement> ElementHasNameProtocol(string name, string protocol)
        {
            return element =>
            {
                var elementTmp = element as IType;

                // The protocol ignores case but the name must match exactly, so "p441" does not
                // match "P441".
                if (elementTmp != null && elementTmp.Protocol.Equals(protocol, StringComparison.InvariantCultureIgnoreCase) && elementTmp.Name.Equals(name))
                {
                    return true;
                }

                return false;
            };
        }

        public static Predicate<IModelFile> AllowToInstall()
        {
            return model =>
            {
                return model.AllowInstall;
            };
        }

        public static Predicate<IModelFile> AllowToInstallSelectedModels()
        {
            return model =>
            {
                return model.AllowInstall && model.Selected;
            };
        }

        public static Predicate<IModelFile> OnlyInstalled()
        {
            return model =>
            {
                return model.IsInstall;
            };
        }

        /// <summary>
        /// Matches IType elements whose ModelFiles list is null or empty; non-IType elements never
        /// match. EmptyEmelement applies the same test.
        /// </summary>
        public static Predicate<IElement> RemoveEmptyTypes()
        {
            return elem =>
            {
                var type = elem as IType;
                if (type == null)
                {
                    return false;
                }
                else if (type.ModelFiles == null || type.ModelFiles.Count == 0)
                {
                    return true;
                }

                return false;
            };
        }

        public static Predicate<IModelFile> GetModelsBySelectedAndType(string type)
        {
            return model =>
            {
                // A model whose parent is missing or unnamed never matches; otherwise it must be
                // selected, and its parent's name must equal type ignoring case.
                return model.Parent != null && !string.IsNullOrEmpty(model.Parent.Name) ? model.Selected && model.Parent.Name.Equals(type, StringComparison.InvariantCultureIgnoreCase) : false;
            };
        }

        public static Predicate<string> ListHasString(string str)
        {
            return inList =>
            {
                // Exact, case-sensitive string equality.
                if (!inList.Equals(str))
                {
                    return false;
                }

                return true;
            };
        }

        public static Predicate<IModelFile> ModelFileHasName(string modelPath)
        {
            return nModel =>
            {
                // Only file names are compared, ignoring folders and case; for example,
                // "C:\a\X.bin" matches "D:\b\x.BIN". An empty or null modelPath matches nothing.
                return nModel != null && !string.IsNullOrEmpty(modelPath) && System.IO.Path.GetFileName(nModel.FileSource).Equals(System.IO.Path.GetFileName(modelPath), StringComparison.InvariantCultureIgnoreCase);
            };
        }

        public static Predicate<IModelFile> ModelFilePath()
        {
            return mModel =>
            {
                // Any non-null InstallPath counts, an empty string included.
                if (mModel.InstallPath != null)
                {
                    return true;
                }

                return false;
            };
        }

        public static Predicate<IModelFile> ModelFileHasLanguage(string language)
        {
            return nModel =>
            {
                if (nModel != null)
                {
                    // Files whose language is "lang_ind" match whatever language is requested.
                    if (nModel.Language.Equals(language, StringComparison.InvariantCultureIgnoreCase)
                        || nModel.Language.Equals("lang_ind", StringComparison.InvariantCultureIgnoreCase))
                    {
                        return true;
                    }
                }

                return false;
            };
        }

        public static Predicate<IModelFile> ModelFileHasAnyLanguageFromList(List<string> languages)
        {
            return nModel =>
            {
                // List.Contains uses case-sensitive string equality, unlike ModelFileHasLanguage,
                // and gives the "lang_ind" marker no special treatment.
                return nModel != null && languages.Contains(nModel.Language);
            };
        }

        public static Predicate<IModelFile> ModelFileIsSelected(bool selected)
        {
            return element =>
            {
                if (element.Selected == selected)
                {
                    return true;
                }

                return false;
            };
        }

        public static Predicate<IModelFile> ModelFileIsType(Type type)
        {
            return element =>
            {
                // Exact runtime type only, so instances of derived types do not match.
                return element.GetType().Equals(type);
            };
        }

        public static Predicate<IModelFile> ModelFileProtocol(string protocolName)
        {
            return element =>
            {
                // Reads the protocol through Parent, so a model without one throws
                // NullReferenceException; the comparison ignores case.
                return element.Parent.Protocol.Equals(protocolName, StringComparison.InvariantCultureIgnoreCase);
            };
        }

        public static Predicate<IElement> IsPx40Element()
        {
            return element =>
            {
                var elementTmp = element as IType;
                if (elementTmp != null)
                {
                    // Requires the "Courier" protocol spelled exactly, then checks the name's
                    // first and third characters. "P441" passes, "P321" does not, and names under
                    // three characters fail.
                    if (string.IsNullOrEmpty(elementTmp.Name) || string.IsNullOrEmpty(elementTmp.Protocol) || !elementTmp.Protocol.Equals("Courier"))
                    {
                        return false;
                    }

                    var nChars = elementTmp.Name.ToCharArray();

                    if (nChars.Length < 3)
                    {
                        return false;
                    }

                    return nChars[0].Equals('P') && nChars[2].Equals('4');
                }

                return false;
            };
        }

        public static Predicate<IElement> IsPx30Element()
        {
            return element =>
            {
                var elementTmp = element as IType;

                if (elementTmp != null)
                {
                    // Checks only that the protocol is exactly "IEC870-5-103" and that the name is
                    // not empty; the name's characters are not examined.
                    if (string.IsNullOrEmpty(elementTmp.Name) || string.IsNullOrEmpty(elementTmp.Protocol) || !elementTmp.Protocol.Equals("IEC870-5-103"))
                    {
                        return false;
                    }

                    return true;
                }

                return false;
            };
        }

        public static Predicate<IElement> IsPx10Px20Element()
        {
            return element =>
            {
                var elementTmp = element as IType;
                if (elementTmp != null)
                {
                    if (string.IsNullOrEmpty(elementTmp.Name) || string.IsNullOrEmpty(elementTmp.Protocol) || !elementTmp.Protocol.Equals("Modbus"))
                    {
                        return false;
                    }

                    var nChars = elementTmp.Name.ToCharArray();

                    if (nChars.Length < 3)
                    {
                        return false;
                    }

                    // Same shape as the Px40 test but for the exact "Modbus" protocol: a Modbus
                    // "P321", with '1' third, matches, while "P341" does not.
                    return nChars[0].Equals('P') && (nChars[2].Equals('1') || nChars[2].Equals('2'));
                }

                return false;
            };
        }

        public static Predicate<IElement> EmptyEmelement()
        {
            return elem =>
            {
                var type = elem as IType;
                if (type == null)
                {
                    return false;
                }
                else if (type.ModelFiles == null || type.ModelFiles.Count == 0)
                {
                    return true;
                }

                return false;
            };
        }

        public static Predicate<IModelFile> VersionFiles()
        {
            return modelFile =>
            {
                // A null model or an empty FileSource fails both this and NotVersionFile, so the
                // two together do not cover every model.
                return modelFile != null && !string.IsNullOrEmpty(modelFile.FileSource) ? IsVersionFile(modelFile) : false;
            };
        }

        public static Predicate<IModelFile> NotVersionFile()
        {
            return modelFile =>
            {
                return modelFile != null && !string.IsNullOrEmpty(modelFile.FileSource) ? !IsVersionFile(modelFile) : false;
            };
        }

        /// <summary>
        /// Find Element by name and protocol.
        /// </summary>
        /// <param name="name">Element name.</param>
        /// <param name="protocol">Element protocol.</param>
        /// <returns>Return Element if can find otherwise null.</returns>
        public static Predicate<IElement> FindByNameAndProtocol(string name, string protocol)
        {
            return e =>
            {
                var type = e as IType;

                if (type == null)
                {
                    return false;
                }

                // Unlike ElementProtocol, this compares the protocol with == and the name with
                // Equals, both exact and case-sensitive.
                return type.Protocol == protocol && type.Name.Equals(name);
            };
        }

        public static Predicate<IModelFile> FindByFileSource(string source)
        {
            // The whole FileSource path is compared ignoring case, not just the file name as in
            // FindByMFileName.
            return e =>
            {
                // ReSharper disable PossibleNullReferenceException
                return e != null ? e.FileSource.Equals(source, StringComparison.InvariantCultureIgnoreCase) : false;

                // ReSharper restore PossibleNullReferenceException
            };
        }

        public static Predicate<IModelFile> FindByMD5Hash(string hash)
        {
            // Ignoring case lets upper- and lowercase hex spellings of the same hash match.
            return e =>
            {
                // ReSharper disable PossibleNullReferenceException
                return e != null ? e.MD5.Equals(hash, StringComparison.InvariantCultureIgnoreCase) : false;

                // ReSharper restore PossibleNullReferenceException
            };
        }

        /// <summary>
        /// Find IModelFile by name.
        /// </summary>
        /// <param name="sourceFilePath">Firmware path.</param>
        /// <returns>Return IModelFile if can find otherwise null.</returns>
        public static Predicate<IModelFile> FindByMFileName(string sourceFilePath)
        {
            return e =>
            {
                if (e == null)
                {
                    return false;
                }

                // Compares file names only, ignoring case, after dropping the folder parts of both
                // paths.
                string sourceName = System.IO.Path.GetFileName(sourceFilePath);
                return System.IO.Path.GetFileName(e.FileSource).Equals(sourceName, StringComparison.InvariantCultureIgnoreCase);
            };
        }

        public static Predicate<IModelFile> ModelFileWithState(DataModelStateEnum dataModelState)
        {
            return nModel =>
            {
                return nModel != null && nModel.DataModelState == dataModelState;
            };
        }

        public static Predicate<IModelFile> ModelFileWithoutState(DataModelStateEnum dataModelState)
        {
            return nModel =>
            {
                // A null model matches neither this nor ModelFileWithState.
                return nModel != null && !(nModel.DataModelState == dataModelState);
            };
        }

        internal static Predicate<IModelFile> ElementHasModelNumeber(string modelNumber)
        {
            return nModel =>
            {
                if (nModel != null)
                {
                    // Every model number is compared until one matches; an empty list gives false.
                    foreach (var elementModelNumber in nModel.ModelNumbers)
                    {
                        // Each stored model number and the requested one are parsed by
                        // ModbusVersionHelper and compared as structures, not as strings.
                        var elementModelNumberObj = ModbusVersionHelper.GetModelNumberStructure(elementModelNumber);
                        if (elementModelNumberObj.Compare(ModbusVersionHelper.GetModelNumberStructure(modelNumber)))
                        {
                            return true;
                        }
                    }
                }

                return false;
            };
        }

        /// <summary>
        /// Check if given element has duplicate in destinated list.
        /// </summary>
        internal static Predicate<T> HasDuplicate<T>(object obj) where T : IEquatable<T>
        {
            return element =>
            {
                // Equality is decided by the Equals(object) override of obj's runtime type, not by
                // T's IEquatable implementation; a null obj makes the predicate throw when
                // invoked.
                return obj.Equals(element);
            };
        }

        /// <summary>
        /// Files whose version contains an asterix (*) are help files, not real version files.
        /// </summary>
        /// <param name="modelFile">The modelFile to validate</param>
        /// <returns>Returns true or false according if the modelFile is a real file of help file.</returns>
        private static bool IsVersionFile(IModelFile modelFile)
        {
            // A null or empty version also counts as not a real version file, so "1.0" passes
            // while "1.*" and "" fail.
            return !string.IsNullOrEmpty(modelFile.Version) && !modelFile.Version.Contains("*");
        }
    }
}
