/* Stand-in for the native acoapi.dll: a simulated CAN bus and CANopen node (see shared/STANDIN.md). Placeholder. */
