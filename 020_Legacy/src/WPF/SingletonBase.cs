namespace Legacy.WPF
{
    /// <summary>
    /// [Design Pattern] Singleton Class
    /// 별도 인스턴트 생성 없이, 언제 어디에서든 Class<> 타입으로 접근 가능해짐. Thread-Safe
    /// 사용 예시: MyClass.Instance.Method()
    /// </summary>
    public abstract class SingletonBase<T> where T : SingletonBase<T>, new()
    {
        /// <summary>
        /// The instance is created once by the static initializer, which the runtime runs
        /// thread-safely.
        /// </summary>
        public static T Instance => _instance;

        /// <summary>
        /// The constructor is protected, but the new() constraint still requires T to have a public
        /// parameterless constructor.
        /// </summary>
        protected SingletonBase()
        {
        }

        private static T _instance = new T();
    }
}
