! ZalriliaUnmanagedMath, complex(8) (ComplexDouble) routines for MatrixComplexDouble and VectorComplexDouble.
! Arrays arrive row-major: an R x C array is declared here as a(C, R). Element-wise routines
! treat every array as rows*cols values in a row.

! C = A + B
subroutine c16add(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) + b(1:rows*cols)
end subroutine c16add

! C = A - B
subroutine c16subtract(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) - b(1:rows*cols)
end subroutine c16subtract

! C = A * B, element by element (complex product)
subroutine c16multiplyterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) * b(1:rows*cols)
end subroutine c16multiplyterm

! C = A / B, element by element
subroutine c16divideterm(a, b, rows, cols, c)
    implicit none
    integer :: rows, cols
    complex(8) :: a(*), b(*), c(*)
    c(1:rows*cols) = a(1:rows*cols) / b(1:rows*cols)
end subroutine c16divideterm

! C (m x n) = A (m x k) times B (k x n); C may be the same array as A or B.
subroutine c16multiply(a, b, m, k, n, c)
    implicit none
    integer :: m, k, n
    complex(8) :: a(k, m), b(n, k), c(n, m)
    complex(8), allocatable :: t(:, :)
    allocate(t(n, m))
    t = matmul(b, a)
    c = t
end subroutine c16multiply

! A = A * s
subroutine c16scale(a, rows, cols, s)
    implicit none
    integer :: rows, cols
    complex(8) :: a(*), s
    a(1:rows*cols) = a(1:rows*cols) * s
end subroutine c16scale

! A = A + o
subroutine c16offset(a, rows, cols, o)
    implicit none
    integer :: rows, cols
    complex(8) :: a(*), o
    a(1:rows*cols) = a(1:rows*cols) + o
end subroutine c16offset

! Square n x n, transposed in place.
subroutine c16transpose(a, n)
    implicit none
    integer :: n
    complex(8) :: a(n, n)
    a = transpose(a)
end subroutine c16transpose

! Out (cols x rows) = transpose of A (rows x cols).
subroutine c16recttranspose(a, rows, cols, out)
    implicit none
    integer :: rows, cols
    complex(8) :: a(cols, rows), out(rows, cols)
    out = transpose(a)
end subroutine c16recttranspose

! Gauss-Jordan inversion with partial pivoting. Returns 0, or the step k whose pivot is zero
! (the matrix is singular), leaving A as it was.
integer function c16invert(a, n)
    implicit none
    integer :: n
    complex(8) :: a(n, n)
    complex(8), allocatable :: w(:, :), inv(:, :), row(:)
    real(8) :: tolerance
    complex(8) :: factor
    integer :: i, k, p
    c16invert = 0
    if (n < 1) return
    allocate(w(n, n), inv(n, n), row(n))
    w = a
    inv = 0
    do i = 1, n
        inv(i, i) = 1
    end do
    tolerance = n * epsilon(1.0_8) * maxval(abs(w))
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (abs(w(p, k)) <= tolerance) then
            c16invert = k
            return
        end if
        if (p /= k) then
            row = w(k, :); w(k, :) = w(p, :); w(p, :) = row
            row = inv(k, :); inv(k, :) = inv(p, :); inv(p, :) = row
        end if
        factor = w(k, k)
        w(k, :) = w(k, :) / factor
        inv(k, :) = inv(k, :) / factor
        do i = 1, n
            if (i /= k) then
                factor = w(i, k)
                w(i, :) = w(i, :) - factor * w(k, :)
                inv(i, :) = inv(i, :) - factor * inv(k, :)
            end if
        end do
    end do
    a = inv
end function c16invert

! Determinant by elimination with partial pivoting on a copy of A.
complex(8) function c16detrmt(a, n)
    implicit none
    integer :: n
    complex(8) :: a(n, n)
    complex(8), allocatable :: w(:, :), row(:)
    integer :: i, k, p
    allocate(w(n, n), row(n))
    w = a
    c16detrmt = 1
    do k = 1, n
        p = k - 1 + maxloc(abs(w(k:n, k)), 1)
        if (w(p, k) == 0) then
            c16detrmt = 0
            return
        end if
        if (p /= k) then
            row = w(k, :); w(k, :) = w(p, :); w(p, :) = row
            c16detrmt = -c16detrmt
        end if
        c16detrmt = c16detrmt * w(k, k)
        do i = k + 1, n
            w(i, k:n) = w(i, k:n) - w(i, k) / w(k, k) * w(k, k:n)
        end do
    end do
end function c16detrmt

! Mean of X(first..last), 1-based and inclusive; 0 for an empty range.
complex(8) function c16average(x, first, last)
    implicit none
    integer :: first, last
    complex(8) :: x(*)
    c16average = 0
    if (last >= first) c16average = sum(x(first:last)) / (last - first + 1)
end function c16average

! A = conjugate of A
subroutine c16conjugate(a, rows, cols)
    implicit none
    integer :: rows, cols
    complex(8) :: a(*)
    a(1:rows*cols) = conjg(a(1:rows*cols))
end subroutine c16conjugate
