namespace CaptureAndConvert
{
  using System;
  using System.Runtime.InteropServices;
  using CaptureAndConvert.Utilities;

  /// <summary>
  /// This class is used to represent a device, with its device id,
  /// problem, status, driver version, modelNumber and Description etc.
  /// @note not unit testable.
  /// </summary>
  public class DeviceInfo : IComparable
  {
    /// <summary>
    /// Device Identifier.
    /// </summary>
    private string deviceID;

    /// <summary>
    /// PCI address.
    /// </summary>
    private uint pciSlotNumber;

    /// <summary>
    /// Bus number of the device.
    /// </summary>
    private uint busNumber;

    /// <summary>
    /// Description of the specific device.
    /// </summary>
    private string description;

    /// <summary>
    /// A problem code which explains the failure. 
    /// </summary>
    private uint problem;

    /// <summary>
    /// Status code of the device.
    /// </summary>
    private uint status;

    /// <summary>
    /// Driver version of the device.
    /// </summary>
    private string driverVersion;

    /// <summary>
    /// Model number of the device.
    /// </summary>
    private int modelNumber;

    /// <summary>
    /// Detailed description of device.
    /// </summary>
    private string detailDescription;

    /// <summary>
    /// Initializes a new instance of the <see cref="DeviceInfo"/> class.
    /// </summary>
    public DeviceInfo()
    {
      // Strings start empty, not null, so CompareTo, Equals and ToString work without null checks
      // on a new object.
      string initial = string.Empty;

      deviceID = initial;
      pciSlotNumber = 0;
      busNumber = 0;
      description = initial;
      problem = 0;
      status = 0;
      driverVersion = initial;
      modelNumber = 0;
      detailDescription = initial;
    }

    /// <summary>
    /// @see System.Object.ToString()
    /// </summary>
    /// <returns>
    /// A <see cref="System.String"/> that represents the current <see cref="Object"/>.
    /// </returns>
    public override string ToString()
    {
      string[] stringArray = new[] {
        "Device ID: " + deviceID,
        "PCI Slot Number: " + pciSlotNumber.ToString(),
        "Bus Number: " + busNumber.ToString(),
        "Description: " + description,
        "Problem: " + problem.ToString(),
        "Status: " + status.ToString(),
        "Driver Version: " + driverVersion,
        "Model Number: " + modelNumber.ToString(),
        "Detail Description: " + detailDescription,
      };

      // Nine lines, placeholders 0 to 8, each ending in CRLF.
      return string.Format("{0}\r\n{1}\r\n{2}\r\n{3}\r\n{4}\r\n{5}\r\n{6}\r\n{7}\r\n{8}\r\n",
        stringArray);
    }

    #region IComparable Members

    /// <summary>
    /// IComparable.CompareTo()
    /// </summary>
    /// <param name="obj">Comparing object.</param>
    /// <returns>Comparing result</returns>
    public virtual int CompareTo(object obj)
    {
      try
      {
        int ans;
        DeviceInfo theComObj = obj as DeviceInfo;

        // Non-DeviceInfo or null arguments compare as equal instead of throwing.
        if (theComObj == null)
        {
          return 0;
        }

        // Orders by description first, then device ID, using culture-sensitive string comparison.
        ans = this.description.CompareTo(theComObj.description);
        if (ans != 0)
        {
          return ans;
        }

        return this.deviceID.CompareTo(theComObj.deviceID);
      }
      catch (Exception)
      {
      }

      // Reached only after an exception, such as a null field on this object, which is reported as
      // equal.
      return 0;
    }
    #endregion

    /// <summary>
    /// @see System.Object.Equals(object)
    /// </summary>
    /// <param name="obj">The <see cref="DeviceInfo"/> to compare with the current <see cref="Object"/>.</param>
    /// <returns></returns>
    [return: MarshalAs(UnmanagedType.U1)]
    public override bool Equals(object obj)
    {
      // Equality uses only device ID and description, matching the keys CompareTo sorts by;
      // GetHashCode is not overridden.
      try
      {
        DeviceInfo cmpDevice = obj as DeviceInfo;
        if (cmpDevice != null 
          && deviceID.Equals(cmpDevice.deviceID) 
          && description.Equals(cmpDevice.description))
        {
          return true;
        }
      }
      catch (Exception)
      {
        //// eat it
      }

      // A null field that throws inside the check also ends here as not equal.
      return false;
    }

    /// <summary>
    /// Gets or sets the device identifier of the associating device.
    /// </summary>
    /// <value>The device ID.</value>
    public string DeviceID
    {
      get
      {
        return deviceID;
      }

      set
      {
        deviceID = value;
      }
    }
    /// <summary>
    /// Gets or sets the PCI slot number of the device.
    /// </summary>
    /// <value>The PCI slot number.</value>
    public uint PciSlotNumber
    {
      get
      {
        return pciSlotNumber;
      }

      set
      {
        pciSlotNumber = value;
      }
    }

    /// <summary>
    /// Gets or sets the bus number of the device.
    /// </summary>
    /// <value>The bus number.</value>
    public uint BusNumber
    {
      get
      {
        return busNumber;
      }

      set
      {
        busNumber = value;
      }
    }

    /// <summary>
    /// Gets or sets the problem code of the device.
    /// </summary>
    /// <value>The problem code.</value>
    public uint Problem
    {
      get
      {
        return problem;
      }

      set
      {
        problem = value;
      }
    }

    /// <summary>
    /// Gets or sets the status code of the device.
    /// </summary>
    /// <value>The status code.</value>
    public uint Status
    {
      get
      {
        return status;
      }

      set
      {
        status = value;
      }
    }

    /// <summary>
    /// Gets or sets the description of the device.
    /// </summary>
    /// <value>The description.</value>
    public string Description
    {
      get
      {
        return description;
      }

      set
      {
        description = value;
      }
    }

    /// <summary>
    /// Gets or sets the driver version of the device.
    /// </summary>
    /// <value>The driver version.</value>
    public string DriverVersion
    {
      get
      {
        return driverVersion;
      }

      set
      {
        driverVersion = value;
      }
    }

    /// <summary>
    /// Gets or sets the model number of the device.
    /// </summary>
    /// <value>The model number.</value>
    public int ModelNumber
    {
      get
      {
        return modelNumber;
      }

      set
      {
        modelNumber = value;
      }
    }

    /// <summary>
    /// Gets or sets the detail description of the device.
    /// </summary>
    /// <value>The detail description.</value>
    public string DetailDescription
    {
      get
      {
        return detailDescription;
      }

      set
      {
        detailDescription = value;
      }
    }
  }
}
