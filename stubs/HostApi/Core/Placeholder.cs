// Stand-in for the host's API: (placeholder, replaced by the core files)
