// Stand-in for Google.Apis.Plus.v1.Data.Person, which NuGet here does not serve. SocialLogIn only reads a profile
// reply into it with JavaScriptSerializer, so it is a plain data class with the fields that it reads.
using System.Collections.Generic;

namespace Google.Apis.Plus.v1.Data
{
    public class Person
    {
        public string Id { get; set; }
        public NameData Name { get; set; }
        public List<EmailsData> Emails { get; set; }

        public class NameData
        {
            public string GivenName { get; set; }
            public string FamilyName { get; set; }
        }

        public class EmailsData
        {
            public string Value { get; set; }
        }
    }
}
