namespace C1.C1Zip {
	/// <summary>
	/// Values match the zlib constants so they pass straight through; Default is -1, not a level,
	/// and levels 2 to 8 have no named member.
	/// </summary>
	enum CompressionLevel {

		/// <summary>
		/// <para>Presumes the least compression.</para>
		/// </summary>
		/// <remarks>
		/// <para>Accepted for Deflate and GZip compression.</para>
		/// </remarks>
		None = 0,        // same as Z_NO_COMPRESSION (0)

		/// <summary>
		/// <para>Presumes compression time is minimized.</para>
		/// </summary>
		/// <remarks>
		/// <para>Accepted for Deflate and GZip compression.</para>
		/// </remarks>
		BestSpeed = 1,        // same as Z_BEST_SPEED (1)

		/// <summary>
		/// <para>Presumes the most compression.</para>
		/// </summary>
		/// <remarks>
		/// <para>Accepted for Deflate and GZip compression.</para>
		/// </remarks>
		BestCompression = 9,        // same as Z_BEST_COMPRESSION (9)

		/// <summary>
		/// <para>Presumes the default compression level.</para>
		/// </summary>
		/// <remarks>
		/// <para>Accepted for Deflate and GZip compression.</para>
		/// </remarks>
		Default = -1,        // same as Z_DEFAULT_COMPRESSION (-1)
	}
}
