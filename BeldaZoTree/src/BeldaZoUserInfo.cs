/*
 * Carries one user's account and subscription details as plain read/write properties over private
 * fields, with no logic of its own. The Serializable attribute lets runtime serializers write its
 * fields, and the public parameterless constructor with public properties is what XmlSerializer
 * needs to create and fill an instance.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;

[Serializable()]
public class BeldaZoUserInfo
{
    private int userIDField;
    private string usernameField;
    private string emailField;
    private string firstNameField;
    private string lastNameField;
    private string languageField;
    private string productField;
    private string statusField;
    private string subscriptionField;
    private string daysLeftField;
    private string serialStatusField;
    /// <summary>
    /// Every string starts empty rather than null, so callers can read any property before it is
    /// set; UserID starts at -1.
    /// </summary>
    public BeldaZoUserInfo()
    {
        this.userIDField = -1;
        this.usernameField = "";
        this.emailField = "";
        this.firstNameField = "";
        this.lastNameField = "";
        this.languageField = "";
        this.productField = "";
        this.statusField = "";
        this.subscriptionField = "";
        this.daysLeftField = "";
        this.serialStatusField = "";
    }
    /// <summary>
    /// The setters store values as given, with no checks, so null or negative input is kept.
    /// </summary>
    public int UserID
    {
        get
        {
            return this.userIDField;
        }
        set
        {
            this.userIDField = value;
        }
    }
    public string Username
    {
        get
        {
            return this.usernameField;
        }
        set
        {
            this.usernameField = value;
        }
    }
    public string Email
    {
        get
        {
            return this.emailField;
        }
        set
        {
            this.emailField = value;
        }
    }
    public string FirstName
    {
        get
        {
            return this.firstNameField;
        }
        set
        {
            this.firstNameField = value;
        }
    }
    public string LastName
    {
        get
        {
            return this.lastNameField;
        }
        set
        {
            this.lastNameField = value;
        }
    }
    public string Language
    {
        get
        {
            return this.languageField;
        }
        set
        {
            this.languageField = value;
        }
    }
    public string Product
    {
        get
        {
            return this.productField;
        }
        set
        {
            this.productField = value;
        }
    }
    public string Status
    {
        get
        {
            return this.statusField;
        }
        set
        {
            this.statusField = value;
        }
    }
    public string Subscription
    {
        get
        {
            return this.subscriptionField;
        }
        set
        {
            this.subscriptionField = value;
        }
    }
    /// <summary>
    /// DaysLeft is held as text, like Status and SerialStatus, so any count in it must be parsed by
    /// the caller.
    /// </summary>
    public string DaysLeft
    {
        get
        {
            return this.daysLeftField;
        }
        set
        {
            this.daysLeftField = value;
        }
    }
    public string SerialStatus
    {
        get
        {
            return this.serialStatusField;
        }
        set
        {
            this.serialStatusField = value;
        }
    }
}
