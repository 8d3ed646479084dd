namespace CaptureAndConvert
{
  using System;

  /// <summary>
  /// This is the filter information class.
  /// @note can not make unit test on such a simple class.
  /// </summary>
  public class FilterInfo
  {
    /// <summary>
    /// This is the filter category.
    /// </summary>
    private Guid category;

    /// <summary>
    /// This is the filter name.
    /// </summary>
    private string name;

    /// <summary>
    /// This is the filter instance.
    /// </summary>
    private int instance;

    /// <summary>
    /// This is the guid of the filter.
    /// </summary>
    private Guid guid;

    /// <summary>
    /// This is the filter's display name.
    /// </summary>
    private string displayName;

    /// <summary>
    /// Gets the filter category.
    /// </summary>
    /// <value>The category.</value>
    public Guid Category
    {
      get
      {
        return category;
      }
    }

    /// <summary>
    /// Gets the name of the filter.
    /// </summary>
    /// <value>The name.</value>
    public string Name
    {
      get
      {
        return name;
      }
    }

    /// <summary>
    /// Gets the filter instance.
    /// </summary>
    public int FilterInstance
    {
      get
      {
        return instance;
      }
    }

    /// <summary>
    /// Gets the guid of the filter.
    /// </summary>
    /// <value>The GUID.</value>
    public Guid Guid
    {
      get
      {
        return guid;
      }
    }

    /// <summary>
    /// Gets the display name of the filter.
    /// </summary>
    /// <value>The display name.</value>
    public string DisplayName
    {
      get
      {
        return displayName;
      }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="FilterInfo"/> class.
    /// </summary>
    /// <param name="categoryGuid">The category GUID.</param>
    /// <param name="name">The name.</param>
    /// <param name="displayName">The display name.</param>
    public FilterInfo(Guid categoryGuid, string name, string displayName)
    {
      // Identifies the filter by name; the GUID is left empty.
      category = categoryGuid;
      this.name = name;
      instance = 0;
      // Guid.Empty marks that this filter is identified by name, not by GUID.
      guid = Guid.Empty;
      this.displayName = displayName;
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="FilterInfo"/> class.
    /// </summary>
    /// <param name="categoryGuid">The category GUID.</param>
    /// <param name="filterGuid">The filter GUID.</param>
    public FilterInfo(Guid categoryGuid, Guid filterGuid)
    {
      // Identifies the filter by GUID; name is empty and displayName stays null.
      category = categoryGuid;
      this.name = string.Empty;
      instance = 0;
      guid = filterGuid;
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="FilterInfo"/> class.
    /// </summary>
    /// <param name="categoryGuid">The category GUID.</param>
    /// <param name="name">The name.</param>
    /// <param name="instance">The instance.</param>
    public FilterInfo(Guid categoryGuid, string name, int instance)
    {
      // Name plus instance index distinguishes several filters with the same name; displayName
      // stays null.
      category = categoryGuid;
      this.name = name;
      this.instance = instance;
      guid = Guid.Empty;
    }
  }
}
