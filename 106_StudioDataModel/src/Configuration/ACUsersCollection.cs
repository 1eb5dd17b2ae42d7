/*
 * Keyed collection of users indexed by lower-cased Login, so Contains ignores letter case and
 * adding logins "Admin" and "admin" together throws.
 */
using System.Collections.ObjectModel;

namespace Studio.Data.Model.Configuration
{
    public class ACUsersCollection : KeyedCollection<string, ACUser>
    {
        #region KeyedCollection<string,ACUser> Members

        protected override string GetKeyForItem(ACUser item)
        {
            return item.Login.ToLower();
        }

        public new bool Contains(string key)
        {
            return base.Contains(key.ToLower());
        }

        #endregion
    }
}
