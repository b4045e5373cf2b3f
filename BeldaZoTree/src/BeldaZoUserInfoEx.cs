/*
 * Extends BeldaZoUserInfo with password, creation date, serial and activation counters, all held
 * as strings. Its constructor runs after the base constructor, so a new instance has every
 * inherited and added field set to a default.
 */
using System;
using System.Xml.Serialization;

[Serializable()]
public class BeldaZoUserInfoEx : BeldaZoUserInfo
{
    private string userPasswordField;
    private string createdOnField;
    private string activationsField;
    private string usedField;
    private string serialField;
    public BeldaZoUserInfoEx()
    {
        this.userPasswordField = "";
        this.createdOnField = "";
        // The two counters start as the text "0" rather than empty, so parsing them as numbers on
        // a new instance gives zero.
        this.activationsField = "0";
        this.usedField = "0";
        this.serialField = "";
    }

    public string UserPassword
    {
        get
        {
            return this.userPasswordField;
        }
        set
        {
            this.userPasswordField = value;
        }
    }
    public string CreatedOn
    {
        get
        {
            return this.createdOnField;
        }
        set
        {
            this.createdOnField = value;
        }
    }

    public string Activations
    {
        get
        {
            return this.activationsField;
        }
        set
        {
            this.activationsField = value;
        }
    }

    public string Used
    {
        get
        {
            return this.usedField;
        }
        set
        {
            this.usedField = value;
        }
    }

    public string Serial
    {
        get
        {
            return this.serialField;
        }
        set
        {
            this.serialField = value;
        }
    }
}
