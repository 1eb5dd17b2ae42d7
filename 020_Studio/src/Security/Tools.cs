using Studio. Data. Model;
using Studio.Data.Model.Configuration;
using System;
using System.DirectoryServices;
using System.Linq;
using System.Security;
using System.Security.Permissions;

namespace Studio.Security
{
    /// <summary>
    /// Classe d'outils de gestion de sécurité
    /// </summary>
    public static class Tools
    {
        /// <summary>
        /// Sentinel returned by the public GetElementEffectiveACLevel when security is disabled; it
        /// sits below every resolved level, since resolved levels are clamped to zero or more.
        /// </summary>
        private const int UndefinedACLevel = -10;

        /// <summary>
        /// Retourne le nom complet (en cours) de l'utilisateur, calculé à partir du domain et du login
        /// </summary>
        public static string GetUserFullName(string domain, string name)
        {
            // Every failure, including a refused permission demand or a directory lookup error,
            // falls through to an empty string rather than throwing.
            try
            {
                // On vérifie ce qu'on demande est autorisé : acces an tant que "Unrestricted"au service Active Directory ou aux machines locales (?!?)
                DirectoryServicesPermission permission = new DirectoryServicesPermission(PermissionState.Unrestricted);
                // The demand is made before the directory lookup, so a refused permission returns
                // an empty string without any directory access.
                permission.Demand();
                // Retour par défaut
                object fullName = null;

                // On récupère le nom complet de l'utilisateur en cours, se servant des informations retournées par un "DirectoryEntry" sur le objet "FullName"
                using (DirectoryEntry entry = new DirectoryEntry("WinNT://" + domain + "/" + name))
                {
                    if (entry != null)
                    {
                        // The property value is an object and may be null when the account has no
                        // full name set; that case also ends in an empty string.
                        fullName = entry.Properties["FullName"].Value;
                    }
                }
                if (fullName != null)
                {
                    return fullName.ToString();
                }
            }
            catch (SecurityException)
            {
            }
            catch (Exception)
            {

            }
            return string.Empty;
        }
        /// <summary>
        /// Retourne le nom complet (en cours) de l'utilisateur
        /// </summary>
        public static string CurrentUserFullName
        {
            // If domain or login cannot be read, both come back empty and the lookup runs on an
            // incomplete path, which usually fails and yields an empty string.
            get { return GetUserFullName(Tools.CurrentUserDomain, Tools.CurrentUserName); }
        }

        /// <summary>
        /// Retourne le domaine de l'utilisateur courant
        /// </summary>
        public static string CurrentUserDomain
        {
            get
            {
                // Empty string is the result whenever the environment permission is refused or
                // reading the domain fails.
                string domain = string.Empty;
                try
                {
                    //Pour vérifie la permission en vaut pour récupérer une variable d'environnement système ("UserDomainName")
                    EnvironmentPermission permissionDomain = new EnvironmentPermission(EnvironmentPermissionAccess.Read, "UserDomainName");
                    if (permissionDomain != null)
                    {
                        permissionDomain.Demand();
                        domain = Environment.UserDomainName;
                    }
                }
                catch (SecurityException)
                {
                }
                catch (Exception)
                {
                }
                return domain;
            }
        }

        /// <summary>
        /// Retourne le nom (login) de l'utilisateur Windows en cours
        /// </summary>
        public static string CurrentUserName
        {
            get
            {
                // Empty string is the result whenever reading the login fails.
                string name = string.Empty;
                try
                {
                    EnvironmentPermission permissionName = new EnvironmentPermission(EnvironmentPermissionAccess.Read, "UserName");
                    if (permissionName != null)
                    {
                        name = Environment.UserName;
                    }
                }
                catch (SecurityException)
                {
                }
                catch (Exception)
                {
                }
                return name;
            }
        }

        /// <summary>
        /// Vérifie si l'utilisateur loggué a des droits d'administration
        /// </summary>
        /// <param name="element">element avec stockage associé</param>
        public static bool IsAdministratorLogOn(IHostStorage element)
        {
            if (element == null)
            {
                return false;
            }
            bool isAdmin = false;

            // Only a DataStorage carries the logged user; any other storage type, or no logged
            // user, means not an administrator.
            DataStorage storage = element.Storage as DataStorage;
            if (storage != null && storage.ACLoggedUser != null)
            {
                isAdmin = storage.ACLoggedUser.IsAdmin;
            }
            return isAdmin;
        }

        /// <summary>
        /// Vérifie si l'utilisateur loggué a les droits nécessaire pour accéder à un element
        /// </summary>
        /// <param name="element">element à tester</param>
        public static bool IsElementAccessible(IElement element)
        {
            if (element == null)
            {
                return false;
            }
            bool bIsAccessible = true;

            // The direct cast throws InvalidCastException if the element does not also implement
            // IHostStorage.
            DataStorage storage = ((IHostStorage)element).Storage as DataStorage;
            // Access is granted by default unless the storage is loaded, has a logged user and has
            // security enabled; any missing condition means no restriction.
            if (storage != null && storage.IsLoaded && storage.ACLoggedUser != null && storage.SecurityEnabled)
            {
                int currentUserLevel = storage.ACLoggedUser.ACLevel;
                // Effective level is the highest of the element and all its ancestors, so a
                // restricted parent also restricts its children.
                int elementLevel = GetElementEffectiveACLevel(element, storage.ACDefaultLevels);

                // Le niveau de securité de l'element doit être inférieur ou égal au niveau de securité de l'utilisateur en cours
                bIsAccessible = currentUserLevel >= elementLevel;
            }
            return bIsAccessible;
        }

        /// <summary>
        /// Vérifie si l'utilisateur loggué a les droits nécessaire pour éditer un element
        /// On regarde alors le niveau de sécurité du parent
        /// </summary>
        /// <param name="element">element à tester</param>
        public static bool IsElementEditable(IElement element)
        {
            if (element == null)
            {
                return false;
            }
            IElement testedElement = element;
            // Editing a child is governed by its parent's level; the storage root has no parent,
            // so it is tested against its own level.
            if ((element is DataStorage) == false)
            {
                // A non-storage element with a null parent yields a null tested element, which
                // IsElementAccessible reports as not accessible.
                testedElement = element.Parent;
            }
            return IsElementAccessible(testedElement);
        }


        /// <summary>
        /// Verifie si l'utilisateur pourra accéder à un element avec le label spécifié, non encore créer
        /// </summary>
        /// <param name="element">element contenant un label de stockage</param>
        /// <param name="label">label que l'on veut tester</param>
        public static bool IsFutureAccessible(IHostStorage element, string label)
        {
            // Defaults to false when the element is null or its storage is not a DataStorage.
            bool localIsAccessible = false;
            // Il faut que l'element soit attaché à une base de donnée valide
            if (element != null)
            {
                DataStorage dataStorage = element.Storage as DataStorage;
                if (dataStorage != null)
                {
                    // Si la sécurité est active
                    if (dataStorage.SecurityEnabled && dataStorage.ACLoggedUser != null)
                    {
                        // On récupère la table des niveaux par défaut
                        ACDefaultLevelsCollection dfltLevels = dataStorage.ACDefaultLevels;

                        // As in IsElementAccessible, a missing logged user means no restriction
                        // and is handled by the else branch.
                        int currentUserLevel = dataStorage.ACLoggedUser.ACLevel;
                        // Only the type default for the label is used; the future parent's level
                        // is not taken into account.
                        int localElemLevel = GetDefaultLevel(label, dfltLevels);
                        // Le niveau de securité de l'element doit être inférieur ou égal au niveau de securité de l'utilisateur en cours
                        localIsAccessible = currentUserLevel >= localElemLevel;
                    }
                    else // sinon on retourne true
                    {
                        localIsAccessible = true;
                    }
                }
            }

            return localIsAccessible;
        }

        /// <summary>
        /// Vérifie si l'utilisateur loggué a les droits nécessaire pour détruire un element
        /// <remarks>
        ///     Un element peut etre supprimé si le niveau de sécurité de l'utilisateur loggué est supérieur ou égal au niveau
        ///     de sécurité de l'element ainsi qu'à tous les éléments qu'il contient
        /// </remarks>
        /// </summary>
        /// <param name="element">element à tester</param>
        public static bool IsElementRemovable(IElement element)
        {
            if (element == null)
            {
                return false;
            }

            // The first check applies the parent rule; the recursive check then requires the whole
            // subtree to be at or below the user's level.
            bool bIsRemovable = IsElementEditable(element);

            if (bIsRemovable)
            {
                // On test tous les elements de la branche maintenant
                DataStorage storage = ((IHostStorage)element).Storage as DataStorage;
                if(storage != null && storage.SecurityEnabled && storage.ACLoggedUser != null)
                { 
					// On récupère le niveau de l'utilisateur en cours
                    ACDefaultLevelsCollection dfltLevels = storage.ACDefaultLevels;
                    // A missing logged user means no restriction, as in IsElementAccessible.
                    int acUserLevel = storage.ACLoggedUser.ACLevel;
                    bIsRemovable = IsElementRemovable(element, acUserLevel, dfltLevels);
                }
            }
            return bIsRemovable;
        }

        /// <summary>
        /// Methode privée pour vérifier si un element est supprimable en testant ses enfants
        /// </summary>
        /// <param name="element">element dont on doit vérifier la suppresion</param>
        /// <param name="acUserLevel">niveau utilisateur</param>
        /// <param name="dfltLevels">table des niveaux par défaut</param>
        private static bool IsElementRemovable(IElement element, int acUserLevel, ACDefaultLevelsCollection dfltLevels)
        {
            if (element == null)
            {
                return false;
            }
            int elementLevel = GetElementEffectiveACLevel(element, dfltLevels);
            // Every node is compared against its own effective level including ancestors, so a
            // restrictive ancestor makes the element unremovable. Example: user 3, parent 2, child
            // own level 5 gives false.
            bool bIsRemovable = acUserLevel >= elementLevel;
            // Children are only visited after the parent passes, and the loop stops at the first
            // refused child.
            if (bIsRemovable && element.Elements != null)
            {

                foreach (IElement subElement in element.Elements)
                {
                    bIsRemovable = IsElementRemovable(subElement, acUserLevel, dfltLevels);
                    if (bIsRemovable == false)
                    {
                        break; // un element n'est pas autorisé => toute la branche n'est pas permise
                    }
                }
            }
            return bIsRemovable;
        }

        /// <summary>
        /// Méthode privée recherchant un niveau de sécurité par défaut avec un label dans un d'éléments spécifique
        /// </summary>
        /// <param name="privilegeType">label spécifique</param>
        /// <param name="dfltLevels">catalogue de niveau par défaut</param>
        private static int GetDefaultLevel(string privilegeType, ACDefaultLevelsCollection dfltLevels)
        {
            // Zero is the level when no default matches or no table is given, which makes the
            // element reachable by any user level of zero or more.
            int level = 0;
            if (dfltLevels == null)
            {
                return level;
            }

            foreach (ACDefaultLevel dflt in dfltLevels)
            {
                // Substring match, not equality: the first default whose name appears anywhere in
                // the label wins, so the collection order decides between overlapping names. An
                // empty default name matches every label.
                if (privilegeType.Contains(dflt.Name))
                {
                    level = dflt.ACLevel;
                    break;
                }
            }

            return level;
        }

        /// <summary>
        /// Retourne le niveau security d'un element
        /// </summary>
        /// <remarks>
        ///     On doit tester si l'element a un niveau de sécurité valide (sinon utilisé le niveau par défaut) et si il a un
        ///     parent, on doit choisir le niveau maximum
        /// </remarks>
        /// <param name="element">element testé</param>
        public static int GetElementEffectiveACLevel(IElement element)
        {
            if (element == null)
            {
                return 0;
            }
            DataStorage storage = ((IHostStorage)element).Storage as DataStorage;
            ACDefaultLevelsCollection dfltLevels = null;

            // Si la sécurité n'est pas activé on retourne -10
            if (storage != null && storage.SecurityEnabled == false)
            {
                return UndefinedACLevel;
            }

            if (storage != null)
            {
                dfltLevels = storage.ACDefaultLevels;
            }

            return GetElementEffectiveACLevel(element, dfltLevels);
        }
        /// <summary>
        /// Méthode privée permettant de retourne le niveau security d'un element
        /// </summary>
        /// <remarks>
        ///     On doit tester si l'element a un niveau de sécurité valide (sinon utilisé le niveau par défaut) et si il a un
        ///     parent, on doit choisir le niveau maximum
        /// </remarks>
        /// <param name="element">element testé</param>
        /// <param name="dfltLevels">table des niveaux par défaut</param>
        private static int GetElementEffectiveACLevel(IElement element, ACDefaultLevelsCollection dfltLevels)
        {
            if (element == null)
            {
                return 0;
            }
            int localAcLevel = element.ACLevel;

            // A negative own level means undefined and falls back to the first type default whose
            // name occurs in TypeId, same substring rule as GetDefaultLevel.
            if (localAcLevel < 0) // si le niveau de l'element n'est pas défini, on utilise les niveaux par défaut
            {
                if (dfltLevels != null)
                {
                    string elemPrivilute = element.TypeId;
                    foreach (ACDefaultLevel dflt in dfltLevels)
                    {
                        if (elemPrivilute.Contains(dflt.Name))
                        {
                            localAcLevel = dflt.ACLevel;
                            break;
                        }
                    }
                }

                // A still-negative result, from no match or a negative default, is clamped to zero
                // so undefined levels never lower an ancestor's maximum.
                if (localAcLevel < 0)
                {
                    localAcLevel = 0; // au cas où....
                }
            }

            // tout element doit admettre un parent sauf le header du stockage lui ne peut etre instancié avec un parent null (dans le constructeur)
            if (element.Parent != null)
            {
                // Recurses to the root; the result is the maximum along the path. Example: own
                // level undefined with default 1, parent 4, grandparent 2 gives 4.
                return Math.Max(localAcLevel, GetElementEffectiveACLevel(element.Parent, dfltLevels));
            }
            else
            {
                return localAcLevel;
            }
        }

        /// <summary>
        /// Retourne les information de l'utilisateur loggué
        /// </summary>
        public static ACUser GetLoggedUser(IHostStorage element)
        {
            ACUser user = null;
            if (element == null)
            {
                return user;
            }

            DataStorage storage = element.Storage as DataStorage;
            if (storage != null)
            {
                user = storage.ACLoggedUser;
            }
            return user;
        }
    }
}
