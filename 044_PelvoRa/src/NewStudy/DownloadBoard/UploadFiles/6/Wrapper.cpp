// Managed C++ 래퍼
public __gc class Wrapper {};
